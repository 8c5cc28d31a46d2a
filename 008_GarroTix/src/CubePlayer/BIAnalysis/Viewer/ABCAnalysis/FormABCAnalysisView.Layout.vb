' The layout of FormABCAnalysisView: the same controls, names and layout as StaticFormABCAnalysisView.Designer.vb
' (whose form name is FormABCAnalysisView), so it reads that form's resources.
Imports C1.Win.C1Ribbon
Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Partial Class FormABCAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StaticFormABCAnalysisView))
        Me.CPRibbon = New C1.Win.C1Ribbon.C1Ribbon
        Me.RibbonApplicationMenu1 = New C1.Win.C1Ribbon.RibbonApplicationMenu
        Me.RibbonConfigToolBar1 = New C1.Win.C1Ribbon.RibbonConfigToolBar
        Me.RibbonQat1 = New C1.Win.C1Ribbon.RibbonQat
        Me.RibbonTab1 = New C1.Win.C1Ribbon.RibbonTab
        Me.RibbonGroup1 = New C1.Win.C1Ribbon.RibbonGroup
        Me.RMSelectedMeasure = New C1.Win.C1Ribbon.RibbonMenu
        Me.RMAnalysisType = New C1.Win.C1Ribbon.RibbonMenu
        Me.RTGAnalysisType = New C1.Win.C1Ribbon.RibbonToggleGroup
        Me.RTBAnalysisABC = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBAnalysisABCExpected = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RTBAnalysisABCFound = New C1.Win.C1Ribbon.RibbonToggleButton
        Me.RibbonGroup2 = New C1.Win.C1Ribbon.RibbonGroup
        Me.RBRun = New C1.Win.C1Ribbon.RibbonButton
        Me.RGExport = New C1.Win.C1Ribbon.RibbonGroup
        Me.RBExportExcel = New C1.Win.C1Ribbon.RibbonButton
        Me.RLMinimum = New C1.Win.C1Ribbon.RibbonLabel
        Me.RLMaximum = New C1.Win.C1Ribbon.RibbonLabel
        Me.RLAverage = New C1.Win.C1Ribbon.RibbonLabel
        Me.CPStatusbar = New C1.Win.C1Ribbon.C1StatusBar
        Me.SBPanelStatus = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator1 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.SBPanelProgressBar = New C1.Win.C1Ribbon.RibbonProgressBar
        Me.RibbonSeparator5 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RibbonSeparator6 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RibbonSeparator7 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RibbonSeparator8 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RLStdDev = New C1.Win.C1Ribbon.RibbonLabel
        Me.RibbonSeparator4 = New C1.Win.C1Ribbon.RibbonSeparator
        Me.RLReferenceValue = New C1.Win.C1Ribbon.RibbonLabel
        Me.TabLeft = New GarroTix.Controls.ControlBase.SuperTabStandard
        Me.SuperTabPage6 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.GridSegmentData = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.SuperTabPage5 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.Graph2DSeriesX = New C1.Win.C1Chart.C1Chart
        Me.SuperTabPage1 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.GridRange = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.PanelRangeSettings = New System.Windows.Forms.Panel
        Me.ButtonApplyRange = New System.Windows.Forms.Button
        Me.ButtonSelectForeColor = New GarroTix.CubePlayer.Viewer.CydalioButton
        Me.ButtonSelectBackColor = New GarroTix.CubePlayer.Viewer.CydalioButton
        Me.ButtonSelectFont = New GarroTix.CubePlayer.Viewer.CydalioButton
        Me.TextBoxMinimumForeColorHeader = New System.Windows.Forms.TextBox
        Me.TextBoxMinimumBackColorHeader = New System.Windows.Forms.TextBox
        Me.TextBoxMinimumFontHeader = New System.Windows.Forms.TextBox
        Me.LabelMinForeColor = New System.Windows.Forms.Label
        Me.LabelMinBackColor = New System.Windows.Forms.Label
        Me.LabelMinFont = New System.Windows.Forms.Label
        Me.CydalioCaptionBar2 = New GarroTix.Controls.ControlBase.CydalioCaptionBar
        Me.STPSimulationSource = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.TabMain = New GarroTix.Controls.ControlBase.SuperTabStandard
        Me.SuperTabPage3 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.GridQueryResults = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.GBAvailableStyles = New GarroTix.Controls.ControlBase.CydalioCaptionBar
        Me.SuperTabPage4 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.ChartControl3D = New C1.Win.C1Chart3D.C1Chart3D
        Me.CydalioCaptionBar1 = New GarroTix.Controls.ControlBase.CydalioCaptionBar
        Me.SuperTabPage7 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.SPGABC = New GarroTix.Controls.SmartPanel.SmartPanelGrouper
        Me.SPVTableABC = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.SPABCTable = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.SPVGraphABC = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.SPABCGraph2D = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.SuperTabPage2 = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.SPGABCExpected = New GarroTix.Controls.SmartPanel.SmartPanelGrouper
        Me.SPVTableABCExpected = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.SPABCExpectedTable = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.SPVGraphABCExpected = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.SPABCExpectedGraph2D = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.SPGABCFound = New GarroTix.Controls.ControlBase.SuperTabPage
        Me.SmartPanelGrouper1 = New GarroTix.Controls.SmartPanel.SmartPanelGrouper
        Me.SPVTableABCFound = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.SPABCFoundTable = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.SPVGraph2DABCFound = New GarroTix.Controls.SmartPanel.SmartPanelViewer
        Me.SPABCFoundGraph2D = New GarroTix.Controls.SmartPanel.SmartPanel
        Me.DialogSelectColor = New System.Windows.Forms.ColorDialog
        Me.DialogSelectFont = New System.Windows.Forms.FontDialog
        CType(Me.CPRibbon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CPStatusbar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabPage6.SuspendLayout()
        CType(Me.GridSegmentData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabPage5.SuspendLayout()
        CType(Me.Graph2DSeriesX, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabPage1.SuspendLayout()
        CType(Me.GridRange, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelRangeSettings.SuspendLayout()
        Me.SuperTabPage3.SuspendLayout()
        CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabPage4.SuspendLayout()
        CType(Me.ChartControl3D, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabPage7.SuspendLayout()
        CType(Me.SPGABC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SPGABC.SuspendLayout()
        CType(Me.SPVTableABC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SPVTableABC.SuspendLayout()
        CType(Me.SPVGraphABC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SPVGraphABC.SuspendLayout()
        Me.SuperTabPage2.SuspendLayout()
        CType(Me.SPGABCExpected, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SPGABCExpected.SuspendLayout()
        CType(Me.SPVTableABCExpected, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SPVTableABCExpected.SuspendLayout()
        CType(Me.SPVGraphABCExpected, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SPVGraphABCExpected.SuspendLayout()
        Me.SPGABCFound.SuspendLayout()
        CType(Me.SmartPanelGrouper1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SmartPanelGrouper1.SuspendLayout()
        CType(Me.SPVTableABCFound, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SPVTableABCFound.SuspendLayout()
        CType(Me.SPVGraph2DABCFound, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SPVGraph2DABCFound.SuspendLayout()
        Me.SuspendLayout()
        '
        'CPRibbon
        '
        Me.CPRibbon.ApplicationMenuHolder = Me.RibbonApplicationMenu1
        Me.CPRibbon.ConfigToolBarHolder = Me.RibbonConfigToolBar1
        Me.CPRibbon.Name = "CPRibbon"
        Me.CPRibbon.QatHolder = Me.RibbonQat1
        Me.CPRibbon.Tabs.Add(Me.RibbonTab1)
        '
        'RibbonApplicationMenu1
        '
        Me.RibbonApplicationMenu1.ID = "RibbonApplicationMenu1"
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
        Me.RibbonTab1.Groups.Add(Me.RibbonGroup2)
        Me.RibbonTab1.Groups.Add(Me.RGExport)
        Me.RibbonTab1.ID = "RibbonTab1"
        Me.RibbonTab1.Text = "Home"
        '
        'RibbonGroup1
        '
        Me.RibbonGroup1.ID = "RibbonGroup1"
        Me.RibbonGroup1.Items.Add(Me.RMSelectedMeasure)
        Me.RibbonGroup1.Items.Add(Me.RMAnalysisType)
        Me.RibbonGroup1.Text = "Select"
        '
        'RMSelectedMeasure
        '
        Me.RMSelectedMeasure.ID = "RMSelectedMeasure"
        Me.RMSelectedMeasure.Text = "Measure"
        Me.RMSelectedMeasure.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.Overlay
        '
        'RMAnalysisType
        '
        Me.RMAnalysisType.ID = "RMAnalysisType"
        Me.RMAnalysisType.Items.Add(Me.RTGAnalysisType)
        Me.RMAnalysisType.Text = "Analysis Type"
        Me.RMAnalysisType.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.Overlay
        '
        'RTGAnalysisType
        '
        Me.RTGAnalysisType.ID = "RTGAnalysisType"
        Me.RTGAnalysisType.Items.Add(Me.RTBAnalysisABC)
        Me.RTGAnalysisType.Items.Add(Me.RTBAnalysisABCExpected)
        Me.RTGAnalysisType.Items.Add(Me.RTBAnalysisABCFound)
        '
        'RTBAnalysisABC
        '
        Me.RTBAnalysisABC.ID = "RTBAnalysisABC"
        Me.RTBAnalysisABC.Pressed = True
        Me.RTBAnalysisABC.Text = "ABC"
        '
        'RTBAnalysisABCExpected
        '
        Me.RTBAnalysisABCExpected.ID = "RTBAnalysisABCExpected"
        Me.RTBAnalysisABCExpected.Text = "ABC+ Expected"
        '
        'RTBAnalysisABCFound
        '
        Me.RTBAnalysisABCFound.ID = "RTBAnalysisABCFound"
        Me.RTBAnalysisABCFound.Text = "ABC+ Found"
        '
        'RibbonGroup2
        '
        Me.RibbonGroup2.ID = "RibbonGroup2"
        Me.RibbonGroup2.Items.Add(Me.RBRun)
        Me.RibbonGroup2.Text = "Options"
        '
        'RBRun
        '
        Me.RBRun.ID = "RBRun"
        Me.RBRun.Text = "Run"
        Me.RBRun.TextImageRelation = C1.Win.C1Ribbon.TextImageRelation.Overlay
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
        Me.CPStatusbar.LeftPaneItems.Add(Me.RibbonSeparator1)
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
        Me.CPStatusbar.Name = "CPStatusbar"
        '
        'SBPanelStatus
        '
        Me.SBPanelStatus.ID = "SBPanelStatus"
        Me.SBPanelStatus.Text = "Ready"
        '
        'RibbonSeparator1
        '
        Me.RibbonSeparator1.ID = "RibbonSeparator1"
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
        Me.TabLeft.Location = New System.Drawing.Point(0, 140)
        Me.TabLeft.Name = "TabLeft"
        Me.TabLeft.PositionTop = False
        Me.TabLeft.RecordFocus = True
        Me.TabLeft.SelectedPageIndex = 0
        Me.TabLeft.SelectedTabPage = Me.SuperTabPage6
        Me.TabLeft.ShrinkPagesToFit = True
        Me.TabLeft.Size = New System.Drawing.Size(250, 491)
        Me.TabLeft.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.ComputerGrid
        Me.TabLeft.SuperTabPages.Add(Me.SuperTabPage6)
        Me.TabLeft.SuperTabPages.Add(Me.SuperTabPage5)
        Me.TabLeft.SuperTabPages.Add(Me.SuperTabPage1)
        Me.TabLeft.SuperTabPages.Add(Me.STPSimulationSource)
        Me.TabLeft.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.TabLeft.TabBoxInnerColor = System.Drawing.Color.White
        Me.TabLeft.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.TabLeft.TabIndex = 23
        Me.TabLeft.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.Tree
        Me.TabLeft.TextAlignment = System.Drawing.StringAlignment.Near
        Me.TabLeft.TextColor = System.Drawing.Color.Black
        Me.TabLeft.TextInactiveColor = System.Drawing.Color.Black
        '
        'SuperTabPage6
        '
        Me.SuperTabPage6.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage6.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage6.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage6.Control = Nothing
        Me.SuperTabPage6.Controls.Add(Me.GridSegmentData)
        Me.SuperTabPage6.DrawBounds = New System.Drawing.Rectangle(1, 445, 248, 23)
        Me.SuperTabPage6.Image = Nothing
        Me.SuperTabPage6.ImageList = Nothing
        Me.SuperTabPage6.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage6.Name = "SuperTabPage6"
        Me.SuperTabPage6.Selected = True
        Me.SuperTabPage6.Size = New System.Drawing.Size(248, 344)
        Me.SuperTabPage6.StartFocus = Nothing
        Me.SuperTabPage6.TabIndex = 3
        Me.SuperTabPage6.Title = "Segment Data"
        Me.SuperTabPage6.ToolTip = ""
        '
        'GridSegmentData
        '
        Me.GridSegmentData.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.GridSegmentData.AllowEditing = False
        Me.GridSegmentData.AllowFiltering = True
        Me.GridSegmentData.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.GridSegmentData.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.None
        Me.GridSegmentData.ColumnInfo = "0,0,0,0,0,90,Columns:"
        Me.GridSegmentData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridSegmentData.Location = New System.Drawing.Point(0, 0)
        Me.GridSegmentData.Name = "GridSegmentData"
        Me.GridSegmentData.Rows.Count = 0
        Me.GridSegmentData.Rows.DefaultSize = 18
        Me.GridSegmentData.Rows.Fixed = 0
        Me.GridSegmentData.ShowSort = False
        Me.GridSegmentData.Size = New System.Drawing.Size(248, 344)
        Me.GridSegmentData.StyleInfo = resources.GetString("GridSegmentData.StyleInfo")
        Me.GridSegmentData.TabIndex = 21
        '
        'SuperTabPage5
        '
        Me.SuperTabPage5.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SuperTabPage5.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage5.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage5.Control = Nothing
        Me.SuperTabPage5.Controls.Add(Me.Graph2DSeriesX)
        Me.SuperTabPage5.DrawBounds = New System.Drawing.Rectangle(1, 422, 248, 23)
        Me.SuperTabPage5.Image = Nothing
        Me.SuperTabPage5.ImageList = Nothing
        Me.SuperTabPage5.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage5.Name = "SuperTabPage5"
        Me.SuperTabPage5.Selected = False
        Me.SuperTabPage5.Size = New System.Drawing.Size(248, 344)
        Me.SuperTabPage5.StartFocus = Nothing
        Me.SuperTabPage5.TabIndex = 2
        Me.SuperTabPage5.Title = "Segment Graph"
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
        Me.Graph2DSeriesX.Size = New System.Drawing.Size(248, 344)
        Me.Graph2DSeriesX.TabIndex = 21
        '
        'SuperTabPage1
        '
        Me.SuperTabPage1.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage1.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage1.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage1.Control = Nothing
        Me.SuperTabPage1.Controls.Add(Me.GridRange)
        Me.SuperTabPage1.Controls.Add(Me.PanelRangeSettings)
        Me.SuperTabPage1.DrawBounds = New System.Drawing.Rectangle(1, 399, 248, 23)
        Me.SuperTabPage1.Image = Nothing
        Me.SuperTabPage1.ImageList = Nothing
        Me.SuperTabPage1.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage1.Name = "SuperTabPage1"
        Me.SuperTabPage1.Selected = False
        Me.SuperTabPage1.Size = New System.Drawing.Size(248, 344)
        Me.SuperTabPage1.StartFocus = Nothing
        Me.SuperTabPage1.TabIndex = 4
        Me.SuperTabPage1.Title = "Segment Styles"
        Me.SuperTabPage1.ToolTip = ""
        '
        'GridRange
        '
        Me.GridRange.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.GridRange.AllowEditing = False
        Me.GridRange.AllowFiltering = True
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
        Me.GridRange.Size = New System.Drawing.Size(248, 204)
        Me.GridRange.StyleInfo = resources.GetString("GridRange.StyleInfo")
        Me.GridRange.TabIndex = 23
        '
        'PanelRangeSettings
        '
        Me.PanelRangeSettings.BackColor = System.Drawing.Color.WhiteSmoke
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
        Me.PanelRangeSettings.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelRangeSettings.Location = New System.Drawing.Point(0, 204)
        Me.PanelRangeSettings.Name = "PanelRangeSettings"
        Me.PanelRangeSettings.Size = New System.Drawing.Size(248, 140)
        Me.PanelRangeSettings.TabIndex = 1
        '
        'ButtonApplyRange
        '
        Me.ButtonApplyRange.Location = New System.Drawing.Point(116, 107)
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
        Me.ButtonSelectForeColor.Location = New System.Drawing.Point(178, 85)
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
        Me.ButtonSelectBackColor.Location = New System.Drawing.Point(178, 58)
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
        Me.ButtonSelectFont.Location = New System.Drawing.Point(178, 30)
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
        Me.TextBoxMinimumForeColorHeader.Location = New System.Drawing.Point(82, 81)
        Me.TextBoxMinimumForeColorHeader.Name = "TextBoxMinimumForeColorHeader"
        Me.TextBoxMinimumForeColorHeader.ReadOnly = True
        Me.TextBoxMinimumForeColorHeader.Size = New System.Drawing.Size(90, 21)
        Me.TextBoxMinimumForeColorHeader.TabIndex = 83
        '
        'TextBoxMinimumBackColorHeader
        '
        Me.TextBoxMinimumBackColorHeader.BackColor = System.Drawing.Color.Bisque
        Me.TextBoxMinimumBackColorHeader.Location = New System.Drawing.Point(82, 54)
        Me.TextBoxMinimumBackColorHeader.Name = "TextBoxMinimumBackColorHeader"
        Me.TextBoxMinimumBackColorHeader.ReadOnly = True
        Me.TextBoxMinimumBackColorHeader.Size = New System.Drawing.Size(90, 21)
        Me.TextBoxMinimumBackColorHeader.TabIndex = 82
        '
        'TextBoxMinimumFontHeader
        '
        Me.TextBoxMinimumFontHeader.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TextBoxMinimumFontHeader.Location = New System.Drawing.Point(82, 28)
        Me.TextBoxMinimumFontHeader.Name = "TextBoxMinimumFontHeader"
        Me.TextBoxMinimumFontHeader.ReadOnly = True
        Me.TextBoxMinimumFontHeader.Size = New System.Drawing.Size(90, 21)
        Me.TextBoxMinimumFontHeader.TabIndex = 81
        Me.TextBoxMinimumFontHeader.Text = "CubePlayer"
        '
        'LabelMinForeColor
        '
        Me.LabelMinForeColor.AutoSize = True
        Me.LabelMinForeColor.Location = New System.Drawing.Point(8, 81)
        Me.LabelMinForeColor.Name = "LabelMinForeColor"
        Me.LabelMinForeColor.Size = New System.Drawing.Size(54, 13)
        Me.LabelMinForeColor.TabIndex = 80
        Me.LabelMinForeColor.Text = "ForeColor"
        '
        'LabelMinBackColor
        '
        Me.LabelMinBackColor.AutoSize = True
        Me.LabelMinBackColor.Location = New System.Drawing.Point(8, 57)
        Me.LabelMinBackColor.Name = "LabelMinBackColor"
        Me.LabelMinBackColor.Size = New System.Drawing.Size(54, 13)
        Me.LabelMinBackColor.TabIndex = 79
        Me.LabelMinBackColor.Text = "BackColor"
        '
        'LabelMinFont
        '
        Me.LabelMinFont.AutoSize = True
        Me.LabelMinFont.Location = New System.Drawing.Point(8, 33)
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
        Me.CydalioCaptionBar2.Size = New System.Drawing.Size(248, 20)
        Me.CydalioCaptionBar2.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.Gray
        Me.CydalioCaptionBar2.TabIndex = 50
        Me.CydalioCaptionBar2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CydalioCaptionBar2.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.CydalioCaptionBar2.TextMargin = New System.Windows.Forms.Padding(5, 0, 0, 0)
        '
        'STPSimulationSource
        '
        Me.STPSimulationSource.BackColor = System.Drawing.SystemColors.Control
        Me.STPSimulationSource.BackColor1 = System.Drawing.SystemColors.Control
        Me.STPSimulationSource.BackColor2 = System.Drawing.SystemColors.Control
        Me.STPSimulationSource.Control = Nothing
        Me.STPSimulationSource.DrawBounds = New System.Drawing.Rectangle(1, 376, 248, 23)
        Me.STPSimulationSource.Image = Nothing
        Me.STPSimulationSource.ImageList = Nothing
        Me.STPSimulationSource.Location = New System.Drawing.Point(0, 0)
        Me.STPSimulationSource.Name = "STPSimulationSource"
        Me.STPSimulationSource.Selected = False
        Me.STPSimulationSource.Size = New System.Drawing.Size(248, 344)
        Me.STPSimulationSource.StartFocus = Nothing
        Me.STPSimulationSource.TabIndex = 1
        Me.STPSimulationSource.Title = "Simulation"
        Me.STPSimulationSource.ToolTip = ""
        '
        'Splitter1
        '
        Me.Splitter1.BackColor = System.Drawing.Color.SteelBlue
        Me.Splitter1.Location = New System.Drawing.Point(250, 140)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(4, 491)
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
        Me.TabMain.Location = New System.Drawing.Point(254, 140)
        Me.TabMain.Name = "TabMain"
        Me.TabMain.PositionTop = False
        Me.TabMain.RecordFocus = True
        Me.TabMain.SelectedPageIndex = 0
        Me.TabMain.SelectedTabPage = Me.SuperTabPage3
        Me.TabMain.ShrinkPagesToFit = True
        Me.TabMain.Size = New System.Drawing.Size(633, 491)
        Me.TabMain.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.ComputerGrid
        Me.TabMain.SuperTabPages.Add(Me.SuperTabPage3)
        Me.TabMain.SuperTabPages.Add(Me.SuperTabPage4)
        Me.TabMain.SuperTabPages.Add(Me.SuperTabPage7)
        Me.TabMain.SuperTabPages.Add(Me.SuperTabPage2)
        Me.TabMain.SuperTabPages.Add(Me.SPGABCFound)
        Me.TabMain.TabAreaColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.TabMain.TabBoxInnerColor = System.Drawing.Color.White
        Me.TabMain.TabBoxLineColor = System.Drawing.SystemColors.ControlDark
        Me.TabMain.TabIndex = 25
        Me.TabMain.TabLook = GarroTix.Controls.ControlBase.SuperTabStandard.TabLookEnum.VStudio2005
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
        Me.SuperTabPage3.DrawBounds = New System.Drawing.Rectangle(3, 468, 35, 23)
        Me.SuperTabPage3.Image = Nothing
        Me.SuperTabPage3.ImageList = Nothing
        Me.SuperTabPage3.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage3.Name = "SuperTabPage3"
        Me.SuperTabPage3.Selected = True
        Me.SuperTabPage3.Size = New System.Drawing.Size(631, 466)
        Me.SuperTabPage3.StartFocus = Nothing
        Me.SuperTabPage3.TabIndex = 0
        Me.SuperTabPage3.Title = "Table"
        Me.SuperTabPage3.ToolTip = ""
        '
        'GridQueryResults
        '
        Me.GridQueryResults.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.GridQueryResults.AllowEditing = False
        Me.GridQueryResults.AllowFiltering = True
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
        Me.GridQueryResults.Size = New System.Drawing.Size(631, 444)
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
        Me.GBAvailableStyles.Size = New System.Drawing.Size(631, 22)
        Me.GBAvailableStyles.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.ComputerGrid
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
        Me.SuperTabPage4.DrawBounds = New System.Drawing.Rectangle(39, 468, 55, 23)
        Me.SuperTabPage4.Image = Nothing
        Me.SuperTabPage4.ImageList = Nothing
        Me.SuperTabPage4.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage4.Name = "SuperTabPage4"
        Me.SuperTabPage4.Selected = False
        Me.SuperTabPage4.Size = New System.Drawing.Size(631, 466)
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
        Me.ChartControl3D.Size = New System.Drawing.Size(631, 444)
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
        Me.CydalioCaptionBar1.Size = New System.Drawing.Size(631, 22)
        Me.CydalioCaptionBar1.SuperHeaderType = GarroTix.Controls.ControlBase.SuperHeaderTypeEnum.ComputerGrid
        Me.CydalioCaptionBar1.TabIndex = 3
        Me.CydalioCaptionBar1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CydalioCaptionBar1.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.CydalioCaptionBar1.TextMargin = New System.Windows.Forms.Padding(5, 0, 0, 0)
        '
        'SuperTabPage7
        '
        Me.SuperTabPage7.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage7.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage7.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage7.Control = Nothing
        Me.SuperTabPage7.Controls.Add(Me.SPGABC)
        Me.SuperTabPage7.DrawBounds = New System.Drawing.Rectangle(95, 468, 28, 23)
        Me.SuperTabPage7.Image = Nothing
        Me.SuperTabPage7.ImageList = Nothing
        Me.SuperTabPage7.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage7.Name = "SuperTabPage7"
        Me.SuperTabPage7.Selected = False
        Me.SuperTabPage7.Size = New System.Drawing.Size(631, 466)
        Me.SuperTabPage7.StartFocus = Nothing
        Me.SuperTabPage7.TabIndex = 5
        Me.SuperTabPage7.Title = "ABC"
        Me.SuperTabPage7.ToolTip = ""
        '
        'SPGABC
        '
        Me.SPGABC.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPGABC.ControlBottomOffset = 0
        Me.SPGABC.ControlLeftOffset = 0
        Me.SPGABC.ControlRightOffset = 0
        Me.SPGABC.ControlTopOffset = 0
        Me.SPGABC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SPGABC.DrawBorder = False
        Me.SPGABC.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.SPGABC.Location = New System.Drawing.Point(0, 0)
        Me.SPGABC.Name = "SPGABC"
        Me.SPGABC.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelGrouper.PanelDirectionEnum.Clockwise0
        Me.SPGABC.Size = New System.Drawing.Size(631, 466)
        Me.SPGABC.SmartPanelGroups.Add(Me.SPVTableABC)
        Me.SPGABC.SmartPanelGroups.Add(Me.SPVGraphABC)
        Me.SPGABC.SplitterBackColor = System.Drawing.Color.LightSteelBlue
        Me.SPGABC.SplitterbarSize = 6
        Me.SPGABC.TabIndex = 10
        '
        'SPVTableABC
        '
        Me.SPVTableABC.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPVTableABC.ControlBottomOffset = 0
        Me.SPVTableABC.ControlLeftOffset = 0
        Me.SPVTableABC.ControlRightOffset = 0
        Me.SPVTableABC.ControlTopOffset = 0
        Me.SPVTableABC.DrawBorder = False
        Me.SPVTableABC.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.SPVTableABC.Lag = 0
        Me.SPVTableABC.Location = New System.Drawing.Point(1, 1)
        Me.SPVTableABC.Name = "SPVTableABC"
        Me.SPVTableABC.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Clockwise90
        Me.SPVTableABC.PanelPercent = New Decimal(New Integer() {500, 0, 0, 65536})
        Me.SPVTableABC.ParamDisplayWidth = 631
        Me.SPVTableABC.Parameters = Nothing
        Me.SPVTableABC.Size = New System.Drawing.Size(629, 230)
        Me.SPVTableABC.SmartPanels.Add(Me.SPABCTable)
        Me.SPVTableABC.SplitterBackColor = System.Drawing.SystemColors.ControlDark
        Me.SPVTableABC.SplitterbarSize = 4
        Me.SPVTableABC.TabIndex = 0
        '
        'SPABCTable
        '
        Me.SPABCTable.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPABCTable.Lag = 0
        Me.SPABCTable.Location = New System.Drawing.Point(1, 1)
        Me.SPABCTable.Name = "SPABCTable"
        Me.SPABCTable.PanelPercent = New Decimal(New Integer() {100, 0, 0, 0})
        Me.SPABCTable.Size = New System.Drawing.Size(627, 228)
        Me.SPABCTable.SmartPanelViewer = Me.SPVTableABC
        Me.SPABCTable.TabIndex = 0
        '
        'SPVGraphABC
        '
        Me.SPVGraphABC.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPVGraphABC.ControlBottomOffset = 0
        Me.SPVGraphABC.ControlLeftOffset = 0
        Me.SPVGraphABC.ControlRightOffset = 0
        Me.SPVGraphABC.ControlTopOffset = 0
        Me.SPVGraphABC.DrawBorder = False
        Me.SPVGraphABC.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.SPVGraphABC.Lag = 0
        Me.SPVGraphABC.Location = New System.Drawing.Point(1, 235)
        Me.SPVGraphABC.Name = "SPVGraphABC"
        Me.SPVGraphABC.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Clockwise90
        Me.SPVGraphABC.PanelPercent = New Decimal(New Integer() {500, 0, 0, 65536})
        Me.SPVGraphABC.ParamDisplayWidth = 631
        Me.SPVGraphABC.Parameters = Nothing
        Me.SPVGraphABC.Size = New System.Drawing.Size(629, 230)
        Me.SPVGraphABC.SmartPanels.Add(Me.SPABCGraph2D)
        Me.SPVGraphABC.SplitterBackColor = System.Drawing.SystemColors.ControlDark
        Me.SPVGraphABC.SplitterbarSize = 4
        Me.SPVGraphABC.TabIndex = 2
        Me.SPVGraphABC.Text = "SmartPanelViewer2"
        '
        'SPABCGraph2D
        '
        Me.SPABCGraph2D.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPABCGraph2D.Lag = 0
        Me.SPABCGraph2D.Location = New System.Drawing.Point(1, 1)
        Me.SPABCGraph2D.Name = "SPABCGraph2D"
        Me.SPABCGraph2D.PanelPercent = New Decimal(New Integer() {100, 0, 0, 0})
        Me.SPABCGraph2D.Size = New System.Drawing.Size(627, 228)
        Me.SPABCGraph2D.SmartPanelViewer = Me.SPVGraphABC
        Me.SPABCGraph2D.TabIndex = 0
        '
        'SuperTabPage2
        '
        Me.SuperTabPage2.BackColor = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.BackColor1 = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.BackColor2 = System.Drawing.SystemColors.Control
        Me.SuperTabPage2.Control = Nothing
        Me.SuperTabPage2.Controls.Add(Me.SPGABCExpected)
        Me.SuperTabPage2.DrawBounds = New System.Drawing.Rectangle(124, 468, 85, 23)
        Me.SuperTabPage2.Image = Nothing
        Me.SuperTabPage2.ImageList = Nothing
        Me.SuperTabPage2.Location = New System.Drawing.Point(0, 0)
        Me.SuperTabPage2.Name = "SuperTabPage2"
        Me.SuperTabPage2.Selected = False
        Me.SuperTabPage2.Size = New System.Drawing.Size(631, 466)
        Me.SuperTabPage2.StartFocus = Nothing
        Me.SuperTabPage2.TabIndex = 3
        Me.SuperTabPage2.Title = "ABC+ Expected"
        Me.SuperTabPage2.ToolTip = ""
        '
        'SPGABCExpected
        '
        Me.SPGABCExpected.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPGABCExpected.ControlBottomOffset = 0
        Me.SPGABCExpected.ControlLeftOffset = 0
        Me.SPGABCExpected.ControlRightOffset = 0
        Me.SPGABCExpected.ControlTopOffset = 0
        Me.SPGABCExpected.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SPGABCExpected.DrawBorder = False
        Me.SPGABCExpected.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.SPGABCExpected.Location = New System.Drawing.Point(0, 0)
        Me.SPGABCExpected.Name = "SPGABCExpected"
        Me.SPGABCExpected.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelGrouper.PanelDirectionEnum.Clockwise0
        Me.SPGABCExpected.Size = New System.Drawing.Size(631, 466)
        Me.SPGABCExpected.SmartPanelGroups.Add(Me.SPVTableABCExpected)
        Me.SPGABCExpected.SmartPanelGroups.Add(Me.SPVGraphABCExpected)
        Me.SPGABCExpected.SplitterBackColor = System.Drawing.Color.LightSteelBlue
        Me.SPGABCExpected.SplitterbarSize = 6
        Me.SPGABCExpected.TabIndex = 9
        '
        'SPVTableABCExpected
        '
        Me.SPVTableABCExpected.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPVTableABCExpected.ControlBottomOffset = 0
        Me.SPVTableABCExpected.ControlLeftOffset = 0
        Me.SPVTableABCExpected.ControlRightOffset = 0
        Me.SPVTableABCExpected.ControlTopOffset = 0
        Me.SPVTableABCExpected.DrawBorder = False
        Me.SPVTableABCExpected.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.SPVTableABCExpected.Lag = 0
        Me.SPVTableABCExpected.Location = New System.Drawing.Point(1, 1)
        Me.SPVTableABCExpected.Name = "SPVTableABCExpected"
        Me.SPVTableABCExpected.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Clockwise90
        Me.SPVTableABCExpected.PanelPercent = New Decimal(New Integer() {500, 0, 0, 65536})
        Me.SPVTableABCExpected.ParamDisplayWidth = 631
        Me.SPVTableABCExpected.Parameters = Nothing
        Me.SPVTableABCExpected.Size = New System.Drawing.Size(629, 230)
        Me.SPVTableABCExpected.SmartPanels.Add(Me.SPABCExpectedTable)
        Me.SPVTableABCExpected.SplitterBackColor = System.Drawing.SystemColors.ControlDark
        Me.SPVTableABCExpected.SplitterbarSize = 4
        Me.SPVTableABCExpected.TabIndex = 0
        '
        'SPABCExpectedTable
        '
        Me.SPABCExpectedTable.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPABCExpectedTable.Lag = 0
        Me.SPABCExpectedTable.Location = New System.Drawing.Point(1, 1)
        Me.SPABCExpectedTable.Name = "SPABCExpectedTable"
        Me.SPABCExpectedTable.PanelPercent = New Decimal(New Integer() {100, 0, 0, 0})
        Me.SPABCExpectedTable.Size = New System.Drawing.Size(627, 228)
        Me.SPABCExpectedTable.SmartPanelViewer = Me.SPVTableABCExpected
        Me.SPABCExpectedTable.TabIndex = 0
        '
        'SPVGraphABCExpected
        '
        Me.SPVGraphABCExpected.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPVGraphABCExpected.ControlBottomOffset = 0
        Me.SPVGraphABCExpected.ControlLeftOffset = 0
        Me.SPVGraphABCExpected.ControlRightOffset = 0
        Me.SPVGraphABCExpected.ControlTopOffset = 0
        Me.SPVGraphABCExpected.DrawBorder = False
        Me.SPVGraphABCExpected.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.SPVGraphABCExpected.Lag = 0
        Me.SPVGraphABCExpected.Location = New System.Drawing.Point(1, 235)
        Me.SPVGraphABCExpected.Name = "SPVGraphABCExpected"
        Me.SPVGraphABCExpected.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Clockwise90
        Me.SPVGraphABCExpected.PanelPercent = New Decimal(New Integer() {500, 0, 0, 65536})
        Me.SPVGraphABCExpected.ParamDisplayWidth = 631
        Me.SPVGraphABCExpected.Parameters = Nothing
        Me.SPVGraphABCExpected.Size = New System.Drawing.Size(629, 230)
        Me.SPVGraphABCExpected.SmartPanels.Add(Me.SPABCExpectedGraph2D)
        Me.SPVGraphABCExpected.SplitterBackColor = System.Drawing.SystemColors.ControlDark
        Me.SPVGraphABCExpected.SplitterbarSize = 4
        Me.SPVGraphABCExpected.TabIndex = 2
        Me.SPVGraphABCExpected.Text = "SmartPanelViewer2"
        '
        'SPABCExpectedGraph2D
        '
        Me.SPABCExpectedGraph2D.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPABCExpectedGraph2D.Lag = 0
        Me.SPABCExpectedGraph2D.Location = New System.Drawing.Point(1, 1)
        Me.SPABCExpectedGraph2D.Name = "SPABCExpectedGraph2D"
        Me.SPABCExpectedGraph2D.PanelPercent = New Decimal(New Integer() {100, 0, 0, 0})
        Me.SPABCExpectedGraph2D.Size = New System.Drawing.Size(627, 228)
        Me.SPABCExpectedGraph2D.SmartPanelViewer = Me.SPVGraphABCExpected
        Me.SPABCExpectedGraph2D.TabIndex = 0
        '
        'SPGABCFound
        '
        Me.SPGABCFound.BackColor = System.Drawing.SystemColors.Control
        Me.SPGABCFound.BackColor1 = System.Drawing.SystemColors.Control
        Me.SPGABCFound.BackColor2 = System.Drawing.SystemColors.Control
        Me.SPGABCFound.Control = Nothing
        Me.SPGABCFound.Controls.Add(Me.SmartPanelGrouper1)
        Me.SPGABCFound.DrawBounds = New System.Drawing.Rectangle(210, 468, 71, 23)
        Me.SPGABCFound.Image = Nothing
        Me.SPGABCFound.ImageList = Nothing
        Me.SPGABCFound.Location = New System.Drawing.Point(0, 0)
        Me.SPGABCFound.Name = "SPGABCFound"
        Me.SPGABCFound.Selected = False
        Me.SPGABCFound.Size = New System.Drawing.Size(631, 466)
        Me.SPGABCFound.StartFocus = Nothing
        Me.SPGABCFound.TabIndex = 4
        Me.SPGABCFound.Title = "ABC+ Found"
        Me.SPGABCFound.ToolTip = ""
        '
        'SmartPanelGrouper1
        '
        Me.SmartPanelGrouper1.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SmartPanelGrouper1.ControlBottomOffset = 0
        Me.SmartPanelGrouper1.ControlLeftOffset = 0
        Me.SmartPanelGrouper1.ControlRightOffset = 0
        Me.SmartPanelGrouper1.ControlTopOffset = 0
        Me.SmartPanelGrouper1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SmartPanelGrouper1.DrawBorder = False
        Me.SmartPanelGrouper1.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.SmartPanelGrouper1.Location = New System.Drawing.Point(0, 0)
        Me.SmartPanelGrouper1.Name = "SmartPanelGrouper1"
        Me.SmartPanelGrouper1.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelGrouper.PanelDirectionEnum.Clockwise0
        Me.SmartPanelGrouper1.Size = New System.Drawing.Size(631, 466)
        Me.SmartPanelGrouper1.SmartPanelGroups.Add(Me.SPVTableABCFound)
        Me.SmartPanelGrouper1.SmartPanelGroups.Add(Me.SPVGraph2DABCFound)
        Me.SmartPanelGrouper1.SplitterBackColor = System.Drawing.Color.LightSteelBlue
        Me.SmartPanelGrouper1.SplitterbarSize = 6
        Me.SmartPanelGrouper1.TabIndex = 9
        '
        'SPVTableABCFound
        '
        Me.SPVTableABCFound.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPVTableABCFound.ControlBottomOffset = 0
        Me.SPVTableABCFound.ControlLeftOffset = 0
        Me.SPVTableABCFound.ControlRightOffset = 0
        Me.SPVTableABCFound.ControlTopOffset = 0
        Me.SPVTableABCFound.DrawBorder = False
        Me.SPVTableABCFound.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.SPVTableABCFound.Lag = 0
        Me.SPVTableABCFound.Location = New System.Drawing.Point(1, 1)
        Me.SPVTableABCFound.Name = "SPVTableABCFound"
        Me.SPVTableABCFound.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Clockwise90
        Me.SPVTableABCFound.PanelPercent = New Decimal(New Integer() {500, 0, 0, 65536})
        Me.SPVTableABCFound.ParamDisplayWidth = 631
        Me.SPVTableABCFound.Parameters = Nothing
        Me.SPVTableABCFound.Size = New System.Drawing.Size(629, 230)
        Me.SPVTableABCFound.SmartPanels.Add(Me.SPABCFoundTable)
        Me.SPVTableABCFound.SplitterBackColor = System.Drawing.SystemColors.ControlDark
        Me.SPVTableABCFound.SplitterbarSize = 4
        Me.SPVTableABCFound.TabIndex = 0
        '
        'SPABCFoundTable
        '
        Me.SPABCFoundTable.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPABCFoundTable.Lag = 0
        Me.SPABCFoundTable.Location = New System.Drawing.Point(1, 1)
        Me.SPABCFoundTable.Name = "SPABCFoundTable"
        Me.SPABCFoundTable.PanelPercent = New Decimal(New Integer() {100, 0, 0, 0})
        Me.SPABCFoundTable.Size = New System.Drawing.Size(627, 228)
        Me.SPABCFoundTable.SmartPanelViewer = Me.SPVTableABCFound
        Me.SPABCFoundTable.TabIndex = 0
        '
        'SPVGraph2DABCFound
        '
        Me.SPVGraph2DABCFound.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPVGraph2DABCFound.ControlBottomOffset = 0
        Me.SPVGraph2DABCFound.ControlLeftOffset = 0
        Me.SPVGraph2DABCFound.ControlRightOffset = 0
        Me.SPVGraph2DABCFound.ControlTopOffset = 0
        Me.SPVGraph2DABCFound.DrawBorder = False
        Me.SPVGraph2DABCFound.DrawBorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
        Me.SPVGraph2DABCFound.Lag = 0
        Me.SPVGraph2DABCFound.Location = New System.Drawing.Point(1, 235)
        Me.SPVGraph2DABCFound.Name = "SPVGraph2DABCFound"
        Me.SPVGraph2DABCFound.PanelDirection = GarroTix.Controls.SmartPanel.SmartPanelViewer.PanelDirectionEnum.Clockwise90
        Me.SPVGraph2DABCFound.PanelPercent = New Decimal(New Integer() {500, 0, 0, 65536})
        Me.SPVGraph2DABCFound.ParamDisplayWidth = 631
        Me.SPVGraph2DABCFound.Parameters = Nothing
        Me.SPVGraph2DABCFound.Size = New System.Drawing.Size(629, 230)
        Me.SPVGraph2DABCFound.SmartPanels.Add(Me.SPABCFoundGraph2D)
        Me.SPVGraph2DABCFound.SplitterBackColor = System.Drawing.SystemColors.ControlDark
        Me.SPVGraph2DABCFound.SplitterbarSize = 4
        Me.SPVGraph2DABCFound.TabIndex = 2
        Me.SPVGraph2DABCFound.Text = "SmartPanelViewer2"
        '
        'SPABCFoundGraph2D
        '
        Me.SPABCFoundGraph2D.BackColor = System.Drawing.Color.FromArgb(CType(CType(193, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.SPABCFoundGraph2D.Lag = 0
        Me.SPABCFoundGraph2D.Location = New System.Drawing.Point(1, 1)
        Me.SPABCFoundGraph2D.Name = "SPABCFoundGraph2D"
        Me.SPABCFoundGraph2D.PanelPercent = New Decimal(New Integer() {100, 0, 0, 0})
        Me.SPABCFoundGraph2D.Size = New System.Drawing.Size(627, 228)
        Me.SPABCFoundGraph2D.SmartPanelViewer = Me.SPVGraph2DABCFound
        Me.SPABCFoundGraph2D.TabIndex = 0
        '
        'FormABCAnalysisView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(887, 653)
        Me.Controls.Add(Me.TabMain)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.TabLeft)
        Me.Controls.Add(Me.CPStatusbar)
        Me.Controls.Add(Me.CPRibbon)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Name = "FormABCAnalysisView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CubePlayer 2008 - ABC+ Analysis View"
        CType(Me.CPRibbon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CPStatusbar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabPage6.ResumeLayout(False)
        CType(Me.GridSegmentData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabPage5.ResumeLayout(False)
        CType(Me.Graph2DSeriesX, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabPage1.ResumeLayout(False)
        CType(Me.GridRange, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelRangeSettings.ResumeLayout(False)
        Me.PanelRangeSettings.PerformLayout()
        Me.SuperTabPage3.ResumeLayout(False)
        CType(Me.GridQueryResults, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabPage4.ResumeLayout(False)
        CType(Me.ChartControl3D, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabPage7.ResumeLayout(False)
        CType(Me.SPGABC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SPGABC.ResumeLayout(False)
        CType(Me.SPVTableABC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SPVTableABC.ResumeLayout(False)
        CType(Me.SPVGraphABC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SPVGraphABC.ResumeLayout(False)
        Me.SuperTabPage2.ResumeLayout(False)
        CType(Me.SPGABCExpected, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SPGABCExpected.ResumeLayout(False)
        CType(Me.SPVTableABCExpected, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SPVTableABCExpected.ResumeLayout(False)
        CType(Me.SPVGraphABCExpected, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SPVGraphABCExpected.ResumeLayout(False)
        Me.SPGABCFound.ResumeLayout(False)
        CType(Me.SmartPanelGrouper1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SmartPanelGrouper1.ResumeLayout(False)
        CType(Me.SPVTableABCFound, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SPVTableABCFound.ResumeLayout(False)
        CType(Me.SPVGraph2DABCFound, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SPVGraph2DABCFound.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
