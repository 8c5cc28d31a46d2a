Namespace GarroTix.CubePlayer.Viewer
Partial Class DockContentGraph2DStyle
    Inherits GarroTix.DockingManager.DockContent

    'REQUIRED BY THE DESIGNER
    'MAY BE MODIFIED BY THE DESIGNER
    'DO NOT MODIFY BY THE CODE EDITOR
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.TabPageSwitcher1 = New CubesPlayer.RibbonStyle.TabPageSwitcher
        Me.TabStripPageChart = New CubesPlayer.RibbonStyle.TabStripPage
        Me.TabPanel2 = New CubesPlayer.RibbonStyle.TabPanel
        Me.ButtonResetSetting = New System.Windows.Forms.Button
        Me.ButtonSaveSetting = New System.Windows.Forms.Button
        Me.ButtonImportMasterSetting = New System.Windows.Forms.Button
        Me.ButtonImportLocalSetting = New System.Windows.Forms.Button
        Me.ButtonLoadSettings = New System.Windows.Forms.Button
        Me.PanelGraphSchema = New CubesPlayer.RibbonStyle.TabPanel
        Me.ButtonImportMaster = New System.Windows.Forms.Button
        Me.ButtonImportLocal = New System.Windows.Forms.Button
        Me.ButtonLoad = New System.Windows.Forms.Button
        Me.TabPanelStyleChart = New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextGraph2DStyle
        Me.TabStripPageChartArea = New CubesPlayer.RibbonStyle.TabStripPage
        Me.TabPanel1 = New CubesPlayer.RibbonStyle.TabPanel
        Me.ChkAxisYScrollBar = New System.Windows.Forms.CheckBox
        Me.ChkAxisYVisible = New System.Windows.Forms.CheckBox
        Me.ChkAxisYReversed = New System.Windows.Forms.CheckBox
        Me.ChkGridLinesAxisYMinor = New System.Windows.Forms.CheckBox
        Me.ChkGridLinesAxisYMajor = New System.Windows.Forms.CheckBox
        Me.CboAxisYCompass = New System.Windows.Forms.ComboBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.NUDAxisYRotation = New System.Windows.Forms.NumericUpDown
        Me.Label29 = New System.Windows.Forms.Label
        Me.TabPanel6 = New CubesPlayer.RibbonStyle.TabPanel
        Me.ChkAxisXScrollBar = New System.Windows.Forms.CheckBox
        Me.ChkAxisXVisible = New System.Windows.Forms.CheckBox
        Me.ChkAxisXReversed = New System.Windows.Forms.CheckBox
        Me.ChkGridLinesAxisXMinor = New System.Windows.Forms.CheckBox
        Me.ChkGridLinesAxisXMajor = New System.Windows.Forms.CheckBox
        Me.CboAxisXCompass = New System.Windows.Forms.ComboBox
        Me.lblCompassAxisX = New System.Windows.Forms.Label
        Me.NUDAxisXRotation = New System.Windows.Forms.NumericUpDown
        Me.Label27 = New System.Windows.Forms.Label
        Me.TabPanelStyleChartArea = New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextGraph2DStyle
        Me.TabStripPage1 = New CubesPlayer.RibbonStyle.TabStripPage
        Me.TabPanelStyleDataLabel = New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextGraph2DStyle
        Me.TabPanel3 = New CubesPlayer.RibbonStyle.TabPanel
        Me.NUDDatalabels = New System.Windows.Forms.NumericUpDown
        Me.Label36 = New System.Windows.Forms.Label
        Me.ChkDataLabelConnected = New System.Windows.Forms.CheckBox
        Me.CboDataLabelCompass = New System.Windows.Forms.ComboBox
        Me.Label37 = New System.Windows.Forms.Label
        Me.ChkShowDataLabels = New System.Windows.Forms.CheckBox
        Me.TabStripPageLegend = New CubesPlayer.RibbonStyle.TabStripPage
        Me.TabPanelStyleLegend = New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextGraph2DStyle
        Me.TabPanelLegend = New CubesPlayer.RibbonStyle.TabPanel
        Me.ChkLegendReversed = New System.Windows.Forms.CheckBox
        Me.CboLegendOrientation = New System.Windows.Forms.ComboBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.CboLegendCompass = New System.Windows.Forms.ComboBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.ChkShowLegend = New System.Windows.Forms.CheckBox
        Me.TabStripPageVisualEffects = New CubesPlayer.RibbonStyle.TabStripPage
        Me.GBVELight = New CubesPlayer.RibbonStyle.TabPanel
        Me.CboVELightShape = New System.Windows.Forms.ComboBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.CboVELightGradient = New System.Windows.Forms.ComboBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.NUDLightSize = New System.Windows.Forms.NumericUpDown
        Me.Label15 = New System.Windows.Forms.Label
        Me.NUDLightShift = New System.Windows.Forms.NumericUpDown
        Me.Label14 = New System.Windows.Forms.Label
        Me.NUDLightScale = New System.Windows.Forms.NumericUpDown
        Me.NUDLightIntensity = New System.Windows.Forms.NumericUpDown
        Me.NUDLightFocus = New System.Windows.Forms.NumericUpDown
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.GBVEShadow = New CubesPlayer.RibbonStyle.TabPanel
        Me.ChkShadowSoft = New System.Windows.Forms.CheckBox
        Me.NUDShadowTransperancy = New System.Windows.Forms.NumericUpDown
        Me.NUDShadowOffset = New System.Windows.Forms.NumericUpDown
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.GBVEEdge = New CubesPlayer.RibbonStyle.TabPanel
        Me.NUDEdgeWidth = New System.Windows.Forms.NumericUpDown
        Me.NUDEdgeRounding = New System.Windows.Forms.NumericUpDown
        Me.NUDEdgeAngle = New System.Windows.Forms.NumericUpDown
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.GBVEColors = New CubesPlayer.RibbonStyle.TabPanel
        Me.NUDColorsHueshift = New System.Windows.Forms.NumericUpDown
        Me.NUDColorsSaturation = New System.Windows.Forms.NumericUpDown
        Me.NUDColorsBrightness = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.TabPanel4 = New CubesPlayer.RibbonStyle.TabPanel
        Me.ChkEnableVisualEffects = New System.Windows.Forms.CheckBox
        Me.TabStripPagePlotArea = New CubesPlayer.RibbonStyle.TabStripPage
        Me.TabPanelPiePlotArea = New CubesPlayer.RibbonStyle.TabPanel
        Me.NUDPieStart = New System.Windows.Forms.NumericUpDown
        Me.Label26 = New System.Windows.Forms.Label
        Me.NUDPieOffset = New System.Windows.Forms.NumericUpDown
        Me.Label25 = New System.Windows.Forms.Label
        Me.NUDPieInnerRadius = New System.Windows.Forms.NumericUpDown
        Me.Label24 = New System.Windows.Forms.Label
        Me.TabPanelStylePlotArea = New CubesPlayer.RibbonStyle.TabPanel
        Me.ChkPlotAreaBoxed = New System.Windows.Forms.CheckBox
        Me.CboHatch = New System.Windows.Forms.ComboBox
        Me.Label30 = New System.Windows.Forms.Label
        Me.ButtonLegendForeColor = New System.Windows.Forms.Button
        Me.TBForecolor = New System.Windows.Forms.TextBox
        Me.LabelForeColor = New System.Windows.Forms.Label
        Me.CboGradient = New System.Windows.Forms.ComboBox
        Me.Label31 = New System.Windows.Forms.Label
        Me.ButtonLegendBackColor2 = New System.Windows.Forms.Button
        Me.ButtonLegendBackcolor1 = New System.Windows.Forms.Button
        Me.TBBackColor2 = New System.Windows.Forms.TextBox
        Me.Label34 = New System.Windows.Forms.Label
        Me.TBBackColor1 = New System.Windows.Forms.TextBox
        Me.Label35 = New System.Windows.Forms.Label
        Me.TabPanelBarPlotArea = New CubesPlayer.RibbonStyle.TabPanel
        Me.ChkBarIs100Percent = New System.Windows.Forms.CheckBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.NUBBarClusterWidth = New System.Windows.Forms.NumericUpDown
        Me.NUBBarClusterOverlap = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.CboBarAppearance = New System.Windows.Forms.ComboBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.ChkBarMultirow = New System.Windows.Forms.CheckBox
        Me.TabPanelFillStylePlotArea = New CubesPlayer.RibbonStyle.TabPanel
        Me.NUDFillStyleAlpha = New System.Windows.Forms.NumericUpDown
        Me.Label21 = New System.Windows.Forms.Label
        Me.Panel3DEffect = New CubesPlayer.RibbonStyle.TabPanel
        Me.ud3DRotation = New System.Windows.Forms.NumericUpDown
        Me.ud3DElevation = New System.Windows.Forms.NumericUpDown
        Me.ud3DDepth = New System.Windows.Forms.NumericUpDown
        Me.cbo3DShading = New System.Windows.Forms.ComboBox
        Me.LabelShading = New System.Windows.Forms.Label
        Me.LabelRotation = New System.Windows.Forms.Label
        Me.LabelElevation = New System.Windows.Forms.Label
        Me.LabelDepth = New System.Windows.Forms.Label
        Me.Chk3DShow = New System.Windows.Forms.CheckBox
        Me.TabStripPageFooter = New CubesPlayer.RibbonStyle.TabStripPage
        Me.TabPanelStyleFooter = New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextGraph2DStyle
        Me.TabPanel5 = New CubesPlayer.RibbonStyle.TabPanel
        Me.TextBoxFooter = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.CboFooterCompass = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.ChkShowFooter = New System.Windows.Forms.CheckBox
        Me.TabStripPageHeader = New CubesPlayer.RibbonStyle.TabStripPage
        Me.TabPanelStyleHeader = New GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextGraph2DStyle
        Me.TabPanel8 = New CubesPlayer.RibbonStyle.TabPanel
        Me.TextBoxHeader = New System.Windows.Forms.TextBox
        Me.Label32 = New System.Windows.Forms.Label
        Me.CboHeaderCompass = New System.Windows.Forms.ComboBox
        Me.Label33 = New System.Windows.Forms.Label
        Me.ChkShowHeader = New System.Windows.Forms.CheckBox
        Me.TabStripMain = New CubesPlayer.RibbonStyle.TabStrip
        Me.TabChart = New CubesPlayer.RibbonStyle.Tab
        Me.TabChartArea = New CubesPlayer.RibbonStyle.Tab
        Me.TabPlotArea = New CubesPlayer.RibbonStyle.Tab
        Me.TabHeader = New CubesPlayer.RibbonStyle.Tab
        Me.TabFooter = New CubesPlayer.RibbonStyle.Tab
        Me.TabLegend = New CubesPlayer.RibbonStyle.Tab
        Me.TabChartlabels = New CubesPlayer.RibbonStyle.Tab
        Me.TabVisualEffects = New CubesPlayer.RibbonStyle.Tab
        Me.DialogSelectFont = New System.Windows.Forms.FontDialog
        Me.DialogSelectColor = New System.Windows.Forms.ColorDialog
        Me.PanelTop.SuspendLayout()
        Me.TabPageSwitcher1.SuspendLayout()
        Me.TabStripPageChart.SuspendLayout()
        Me.TabPanel2.SuspendLayout()
        Me.PanelGraphSchema.SuspendLayout()
        Me.TabStripPageChartArea.SuspendLayout()
        Me.TabPanel1.SuspendLayout()
        CType(Me.NUDAxisYRotation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPanel6.SuspendLayout()
        CType(Me.NUDAxisXRotation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabStripPage1.SuspendLayout()
        Me.TabPanel3.SuspendLayout()
        CType(Me.NUDDatalabels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabStripPageLegend.SuspendLayout()
        Me.TabPanelLegend.SuspendLayout()
        Me.TabStripPageVisualEffects.SuspendLayout()
        Me.GBVELight.SuspendLayout()
        CType(Me.NUDLightSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDLightShift, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDLightScale, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDLightIntensity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDLightFocus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GBVEShadow.SuspendLayout()
        CType(Me.NUDShadowTransperancy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDShadowOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GBVEEdge.SuspendLayout()
        CType(Me.NUDEdgeWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDEdgeRounding, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDEdgeAngle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GBVEColors.SuspendLayout()
        CType(Me.NUDColorsHueshift, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDColorsSaturation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDColorsBrightness, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPanel4.SuspendLayout()
        Me.TabStripPagePlotArea.SuspendLayout()
        Me.TabPanelPiePlotArea.SuspendLayout()
        CType(Me.NUDPieStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDPieOffset, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUDPieInnerRadius, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPanelStylePlotArea.SuspendLayout()
        Me.TabPanelBarPlotArea.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.NUBBarClusterWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NUBBarClusterOverlap, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPanelFillStylePlotArea.SuspendLayout()
        CType(Me.NUDFillStyleAlpha, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3DEffect.SuspendLayout()
        CType(Me.ud3DRotation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud3DElevation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ud3DDepth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabStripPageFooter.SuspendLayout()
        Me.TabPanel5.SuspendLayout()
        Me.TabStripPageHeader.SuspendLayout()
        Me.TabPanel8.SuspendLayout()
        Me.TabStripMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.TabPageSwitcher1)
        Me.PanelTop.Controls.Add(Me.TabStripMain)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(984, 200)
        Me.PanelTop.TabIndex = 25
        '
        'TabPageSwitcher1
        '
        Me.TabPageSwitcher1.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.TabPageSwitcher1.Controls.Add(Me.TabStripPagePlotArea)
        Me.TabPageSwitcher1.Controls.Add(Me.TabStripPageHeader)
        Me.TabPageSwitcher1.Controls.Add(Me.TabStripPageFooter)
        Me.TabPageSwitcher1.Controls.Add(Me.TabStripPageLegend)
        Me.TabPageSwitcher1.Controls.Add(Me.TabStripPage1)
        Me.TabPageSwitcher1.Controls.Add(Me.TabStripPageVisualEffects)
        Me.TabPageSwitcher1.Controls.Add(Me.TabStripPageChartArea)
        Me.TabPageSwitcher1.Controls.Add(Me.TabStripPageChart)
        Me.TabPageSwitcher1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabPageSwitcher1.Location = New System.Drawing.Point(0, 24)
        Me.TabPageSwitcher1.Name = "TabPageSwitcher1"
        Me.TabPageSwitcher1.SelectedTabStripPage = Me.TabStripPagePlotArea
        Me.TabPageSwitcher1.Size = New System.Drawing.Size(984, 176)
        Me.TabPageSwitcher1.TabIndex = 1
        Me.TabPageSwitcher1.TabStrip = Me.TabStripMain
        Me.TabPageSwitcher1.Text = "TabPageSwitcher1"
        '
        'TabStripPageChart
        '
        Me.TabStripPageChart.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPageChart.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPageChart.Caption = ""
        Me.TabStripPageChart.Controls.Add(Me.TabPanel2)
        Me.TabStripPageChart.Controls.Add(Me.PanelGraphSchema)
        Me.TabStripPageChart.Controls.Add(Me.TabPanelStyleChart)
        Me.TabStripPageChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabStripPageChart.Location = New System.Drawing.Point(4, 0)
        Me.TabStripPageChart.Name = "TabStripPageChart"
        Me.TabStripPageChart.Opacity = 255
        Me.TabStripPageChart.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.TabStripPageChart.Size = New System.Drawing.Size(976, 174)
        Me.TabStripPageChart.Speed = 8
        Me.TabStripPageChart.TabIndex = 6
        '
        'TabPanel2
        '
        Me.TabPanel2.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanel2.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanel2.Caption = "Setting"
        Me.TabPanel2.Controls.Add(Me.ButtonResetSetting)
        Me.TabPanel2.Controls.Add(Me.ButtonSaveSetting)
        Me.TabPanel2.Controls.Add(Me.ButtonImportMasterSetting)
        Me.TabPanel2.Controls.Add(Me.ButtonImportLocalSetting)
        Me.TabPanel2.Controls.Add(Me.ButtonLoadSettings)
        Me.TabPanel2.Location = New System.Drawing.Point(153, 2)
        Me.TabPanel2.Name = "TabPanel2"
        Me.TabPanel2.Opacity = 255
        Me.TabPanel2.Size = New System.Drawing.Size(240, 170)
        Me.TabPanel2.Speed = 1
        Me.TabPanel2.TabIndex = 23
        '
        'ButtonResetSetting
        '
        Me.ButtonResetSetting.Location = New System.Drawing.Point(142, 71)
        Me.ButtonResetSetting.Name = "ButtonResetSetting"
        Me.ButtonResetSetting.Size = New System.Drawing.Size(90, 57)
        Me.ButtonResetSetting.TabIndex = 23
        Me.ButtonResetSetting.Text = "Set as default setting"
        Me.ButtonResetSetting.UseVisualStyleBackColor = True
        '
        'ButtonSaveSetting
        '
        Me.ButtonSaveSetting.Location = New System.Drawing.Point(142, 4)
        Me.ButtonSaveSetting.Name = "ButtonSaveSetting"
        Me.ButtonSaveSetting.Size = New System.Drawing.Size(90, 57)
        Me.ButtonSaveSetting.TabIndex = 22
        Me.ButtonSaveSetting.Text = "Save"
        Me.ButtonSaveSetting.UseVisualStyleBackColor = True
        '
        'ButtonImportMasterSetting
        '
        Me.ButtonImportMasterSetting.Location = New System.Drawing.Point(7, 89)
        Me.ButtonImportMasterSetting.Name = "ButtonImportMasterSetting"
        Me.ButtonImportMasterSetting.Size = New System.Drawing.Size(127, 40)
        Me.ButtonImportMasterSetting.TabIndex = 21
        Me.ButtonImportMasterSetting.Text = "Import setting from master catalog..."
        Me.ButtonImportMasterSetting.UseVisualStyleBackColor = True
        '
        'ButtonImportLocalSetting
        '
        Me.ButtonImportLocalSetting.Location = New System.Drawing.Point(7, 46)
        Me.ButtonImportLocalSetting.Name = "ButtonImportLocalSetting"
        Me.ButtonImportLocalSetting.Size = New System.Drawing.Size(127, 40)
        Me.ButtonImportLocalSetting.TabIndex = 20
        Me.ButtonImportLocalSetting.Text = "Import setting from local catalog..."
        Me.ButtonImportLocalSetting.UseVisualStyleBackColor = True
        '
        'ButtonLoadSettings
        '
        Me.ButtonLoadSettings.Location = New System.Drawing.Point(7, 4)
        Me.ButtonLoadSettings.Name = "ButtonLoadSettings"
        Me.ButtonLoadSettings.Size = New System.Drawing.Size(127, 40)
        Me.ButtonLoadSettings.TabIndex = 19
        Me.ButtonLoadSettings.Text = "Load existing settings..."
        Me.ButtonLoadSettings.UseVisualStyleBackColor = True
        '
        'PanelGraphSchema
        '
        Me.PanelGraphSchema.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.PanelGraphSchema.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.PanelGraphSchema.Caption = "Schema"
        Me.PanelGraphSchema.Controls.Add(Me.ButtonImportMaster)
        Me.PanelGraphSchema.Controls.Add(Me.ButtonImportLocal)
        Me.PanelGraphSchema.Controls.Add(Me.ButtonLoad)
        Me.PanelGraphSchema.Location = New System.Drawing.Point(3, 2)
        Me.PanelGraphSchema.Name = "PanelGraphSchema"
        Me.PanelGraphSchema.Opacity = 255
        Me.PanelGraphSchema.Size = New System.Drawing.Size(147, 170)
        Me.PanelGraphSchema.Speed = 1
        Me.PanelGraphSchema.TabIndex = 22
        '
        'ButtonImportMaster
        '
        Me.ButtonImportMaster.Location = New System.Drawing.Point(7, 88)
        Me.ButtonImportMaster.Name = "ButtonImportMaster"
        Me.ButtonImportMaster.Size = New System.Drawing.Size(127, 40)
        Me.ButtonImportMaster.TabIndex = 21
        Me.ButtonImportMaster.Text = "Import schema from master catalog..."
        Me.ButtonImportMaster.UseVisualStyleBackColor = True
        '
        'ButtonImportLocal
        '
        Me.ButtonImportLocal.Location = New System.Drawing.Point(7, 45)
        Me.ButtonImportLocal.Name = "ButtonImportLocal"
        Me.ButtonImportLocal.Size = New System.Drawing.Size(127, 40)
        Me.ButtonImportLocal.TabIndex = 20
        Me.ButtonImportLocal.Text = "Import schema from local catalog..."
        Me.ButtonImportLocal.UseVisualStyleBackColor = True
        '
        'ButtonLoad
        '
        Me.ButtonLoad.Location = New System.Drawing.Point(7, 4)
        Me.ButtonLoad.Name = "ButtonLoad"
        Me.ButtonLoad.Size = New System.Drawing.Size(127, 40)
        Me.ButtonLoad.TabIndex = 19
        Me.ButtonLoad.Text = "Load existing schemas..."
        Me.ButtonLoad.UseVisualStyleBackColor = True
        '
        'TabPanelStyleChart
        '
        Me.TabPanelStyleChart.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TabPanelStyleChart.Location = New System.Drawing.Point(396, 2)
        Me.TabPanelStyleChart.Name = "TabPanelStyleChart"
        Me.TabPanelStyleChart.Size = New System.Drawing.Size(519, 170)
        Me.TabPanelStyleChart.TabIndex = 0
        '
        'TabStripPageChartArea
        '
        Me.TabStripPageChartArea.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPageChartArea.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPageChartArea.Caption = ""
        Me.TabStripPageChartArea.Controls.Add(Me.TabPanel1)
        Me.TabStripPageChartArea.Controls.Add(Me.TabPanel6)
        Me.TabStripPageChartArea.Controls.Add(Me.TabPanelStyleChartArea)
        Me.TabStripPageChartArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabStripPageChartArea.Location = New System.Drawing.Point(4, 0)
        Me.TabStripPageChartArea.Name = "TabStripPageChartArea"
        Me.TabStripPageChartArea.Opacity = 255
        Me.TabStripPageChartArea.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.TabStripPageChartArea.Size = New System.Drawing.Size(976, 174)
        Me.TabStripPageChartArea.Speed = 8
        Me.TabStripPageChartArea.TabIndex = 0
        '
        'TabPanel1
        '
        Me.TabPanel1.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanel1.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanel1.Caption = "Axis Y"
        Me.TabPanel1.Controls.Add(Me.ChkAxisYScrollBar)
        Me.TabPanel1.Controls.Add(Me.ChkAxisYVisible)
        Me.TabPanel1.Controls.Add(Me.ChkAxisYReversed)
        Me.TabPanel1.Controls.Add(Me.ChkGridLinesAxisYMinor)
        Me.TabPanel1.Controls.Add(Me.ChkGridLinesAxisYMajor)
        Me.TabPanel1.Controls.Add(Me.CboAxisYCompass)
        Me.TabPanel1.Controls.Add(Me.Label28)
        Me.TabPanel1.Controls.Add(Me.NUDAxisYRotation)
        Me.TabPanel1.Controls.Add(Me.Label29)
        Me.TabPanel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TabPanel1.Location = New System.Drawing.Point(190, 2)
        Me.TabPanel1.Name = "TabPanel1"
        Me.TabPanel1.Opacity = 255
        Me.TabPanel1.Size = New System.Drawing.Size(184, 170)
        Me.TabPanel1.Speed = 1
        Me.TabPanel1.TabIndex = 27
        '
        'ChkAxisYScrollBar
        '
        Me.ChkAxisYScrollBar.AutoSize = True
        Me.ChkAxisYScrollBar.BackColor = System.Drawing.Color.Transparent
        Me.ChkAxisYScrollBar.Location = New System.Drawing.Point(97, 127)
        Me.ChkAxisYScrollBar.Name = "ChkAxisYScrollBar"
        Me.ChkAxisYScrollBar.Size = New System.Drawing.Size(67, 17)
        Me.ChkAxisYScrollBar.TabIndex = 49
        Me.ChkAxisYScrollBar.Text = "ScrollBar"
        Me.ChkAxisYScrollBar.UseVisualStyleBackColor = False
        Me.ChkAxisYScrollBar.Visible = False
        '
        'ChkAxisYVisible
        '
        Me.ChkAxisYVisible.AutoSize = True
        Me.ChkAxisYVisible.BackColor = System.Drawing.Color.Transparent
        Me.ChkAxisYVisible.Checked = True
        Me.ChkAxisYVisible.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkAxisYVisible.Location = New System.Drawing.Point(13, 128)
        Me.ChkAxisYVisible.Name = "ChkAxisYVisible"
        Me.ChkAxisYVisible.Size = New System.Drawing.Size(55, 17)
        Me.ChkAxisYVisible.TabIndex = 48
        Me.ChkAxisYVisible.Text = "Visible"
        Me.ChkAxisYVisible.UseVisualStyleBackColor = False
        '
        'ChkAxisYReversed
        '
        Me.ChkAxisYReversed.AutoSize = True
        Me.ChkAxisYReversed.BackColor = System.Drawing.Color.Transparent
        Me.ChkAxisYReversed.Location = New System.Drawing.Point(13, 108)
        Me.ChkAxisYReversed.Name = "ChkAxisYReversed"
        Me.ChkAxisYReversed.Size = New System.Drawing.Size(72, 17)
        Me.ChkAxisYReversed.TabIndex = 47
        Me.ChkAxisYReversed.Text = "Reversed"
        Me.ChkAxisYReversed.UseVisualStyleBackColor = False
        '
        'ChkGridLinesAxisYMinor
        '
        Me.ChkGridLinesAxisYMinor.AutoSize = True
        Me.ChkGridLinesAxisYMinor.BackColor = System.Drawing.Color.Transparent
        Me.ChkGridLinesAxisYMinor.Location = New System.Drawing.Point(13, 88)
        Me.ChkGridLinesAxisYMinor.Name = "ChkGridLinesAxisYMinor"
        Me.ChkGridLinesAxisYMinor.Size = New System.Drawing.Size(138, 17)
        Me.ChkGridLinesAxisYMinor.TabIndex = 46
        Me.ChkGridLinesAxisYMinor.Text = "Show Grid Lines (Minor)"
        Me.ChkGridLinesAxisYMinor.UseVisualStyleBackColor = False
        '
        'ChkGridLinesAxisYMajor
        '
        Me.ChkGridLinesAxisYMajor.AutoSize = True
        Me.ChkGridLinesAxisYMajor.BackColor = System.Drawing.Color.Transparent
        Me.ChkGridLinesAxisYMajor.Location = New System.Drawing.Point(13, 68)
        Me.ChkGridLinesAxisYMajor.Name = "ChkGridLinesAxisYMajor"
        Me.ChkGridLinesAxisYMajor.Size = New System.Drawing.Size(139, 17)
        Me.ChkGridLinesAxisYMajor.TabIndex = 45
        Me.ChkGridLinesAxisYMajor.Text = "Show Grid Lines (Major)"
        Me.ChkGridLinesAxisYMajor.UseVisualStyleBackColor = False
        '
        'CboAxisYCompass
        '
        Me.CboAxisYCompass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboAxisYCompass.Location = New System.Drawing.Point(69, 41)
        Me.CboAxisYCompass.Name = "CboAxisYCompass"
        Me.CboAxisYCompass.Size = New System.Drawing.Size(100, 21)
        Me.CboAxisYCompass.TabIndex = 44
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.BackColor = System.Drawing.Color.Transparent
        Me.Label28.Location = New System.Drawing.Point(8, 43)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(50, 13)
        Me.Label28.TabIndex = 43
        Me.Label28.Text = "Compass"
        '
        'NUDAxisYRotation
        '
        Me.NUDAxisYRotation.Location = New System.Drawing.Point(120, 14)
        Me.NUDAxisYRotation.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me.NUDAxisYRotation.Minimum = New Decimal(New Integer() {180, 0, 0, -2147483648})
        Me.NUDAxisYRotation.Name = "NUDAxisYRotation"
        Me.NUDAxisYRotation.Size = New System.Drawing.Size(50, 21)
        Me.NUDAxisYRotation.TabIndex = 42
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.BackColor = System.Drawing.Color.Transparent
        Me.Label29.Location = New System.Drawing.Point(8, 14)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(104, 13)
        Me.Label29.TabIndex = 41
        Me.Label29.Text = "AnnotationRotation "
        '
        'TabPanel6
        '
        Me.TabPanel6.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanel6.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanel6.Caption = "Axis X"
        Me.TabPanel6.Controls.Add(Me.ChkAxisXScrollBar)
        Me.TabPanel6.Controls.Add(Me.ChkAxisXVisible)
        Me.TabPanel6.Controls.Add(Me.ChkAxisXReversed)
        Me.TabPanel6.Controls.Add(Me.ChkGridLinesAxisXMinor)
        Me.TabPanel6.Controls.Add(Me.ChkGridLinesAxisXMajor)
        Me.TabPanel6.Controls.Add(Me.CboAxisXCompass)
        Me.TabPanel6.Controls.Add(Me.lblCompassAxisX)
        Me.TabPanel6.Controls.Add(Me.NUDAxisXRotation)
        Me.TabPanel6.Controls.Add(Me.Label27)
        Me.TabPanel6.Location = New System.Drawing.Point(3, 2)
        Me.TabPanel6.Name = "TabPanel6"
        Me.TabPanel6.Opacity = 255
        Me.TabPanel6.Size = New System.Drawing.Size(184, 170)
        Me.TabPanel6.Speed = 1
        Me.TabPanel6.TabIndex = 25
        '
        'ChkAxisXScrollBar
        '
        Me.ChkAxisXScrollBar.AutoSize = True
        Me.ChkAxisXScrollBar.BackColor = System.Drawing.Color.Transparent
        Me.ChkAxisXScrollBar.Location = New System.Drawing.Point(97, 127)
        Me.ChkAxisXScrollBar.Name = "ChkAxisXScrollBar"
        Me.ChkAxisXScrollBar.Size = New System.Drawing.Size(67, 17)
        Me.ChkAxisXScrollBar.TabIndex = 49
        Me.ChkAxisXScrollBar.Text = "ScrollBar"
        Me.ChkAxisXScrollBar.UseVisualStyleBackColor = False
        '
        'ChkAxisXVisible
        '
        Me.ChkAxisXVisible.AutoSize = True
        Me.ChkAxisXVisible.BackColor = System.Drawing.Color.Transparent
        Me.ChkAxisXVisible.Checked = True
        Me.ChkAxisXVisible.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkAxisXVisible.Location = New System.Drawing.Point(13, 128)
        Me.ChkAxisXVisible.Name = "ChkAxisXVisible"
        Me.ChkAxisXVisible.Size = New System.Drawing.Size(55, 17)
        Me.ChkAxisXVisible.TabIndex = 48
        Me.ChkAxisXVisible.Text = "Visible"
        Me.ChkAxisXVisible.UseVisualStyleBackColor = False
        '
        'ChkAxisXReversed
        '
        Me.ChkAxisXReversed.AutoSize = True
        Me.ChkAxisXReversed.BackColor = System.Drawing.Color.Transparent
        Me.ChkAxisXReversed.Location = New System.Drawing.Point(13, 108)
        Me.ChkAxisXReversed.Name = "ChkAxisXReversed"
        Me.ChkAxisXReversed.Size = New System.Drawing.Size(72, 17)
        Me.ChkAxisXReversed.TabIndex = 47
        Me.ChkAxisXReversed.Text = "Reversed"
        Me.ChkAxisXReversed.UseVisualStyleBackColor = False
        '
        'ChkGridLinesAxisXMinor
        '
        Me.ChkGridLinesAxisXMinor.AutoSize = True
        Me.ChkGridLinesAxisXMinor.BackColor = System.Drawing.Color.Transparent
        Me.ChkGridLinesAxisXMinor.Location = New System.Drawing.Point(13, 88)
        Me.ChkGridLinesAxisXMinor.Name = "ChkGridLinesAxisXMinor"
        Me.ChkGridLinesAxisXMinor.Size = New System.Drawing.Size(138, 17)
        Me.ChkGridLinesAxisXMinor.TabIndex = 46
        Me.ChkGridLinesAxisXMinor.Text = "Show Grid Lines (Minor)"
        Me.ChkGridLinesAxisXMinor.UseVisualStyleBackColor = False
        '
        'ChkGridLinesAxisXMajor
        '
        Me.ChkGridLinesAxisXMajor.AutoSize = True
        Me.ChkGridLinesAxisXMajor.BackColor = System.Drawing.Color.Transparent
        Me.ChkGridLinesAxisXMajor.Location = New System.Drawing.Point(13, 68)
        Me.ChkGridLinesAxisXMajor.Name = "ChkGridLinesAxisXMajor"
        Me.ChkGridLinesAxisXMajor.Size = New System.Drawing.Size(139, 17)
        Me.ChkGridLinesAxisXMajor.TabIndex = 45
        Me.ChkGridLinesAxisXMajor.Text = "Show Grid Lines (Major)"
        Me.ChkGridLinesAxisXMajor.UseVisualStyleBackColor = False
        '
        'CboAxisXCompass
        '
        Me.CboAxisXCompass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboAxisXCompass.Location = New System.Drawing.Point(69, 41)
        Me.CboAxisXCompass.Name = "CboAxisXCompass"
        Me.CboAxisXCompass.Size = New System.Drawing.Size(100, 21)
        Me.CboAxisXCompass.TabIndex = 44
        '
        'lblCompassAxisX
        '
        Me.lblCompassAxisX.AutoSize = True
        Me.lblCompassAxisX.BackColor = System.Drawing.Color.Transparent
        Me.lblCompassAxisX.Location = New System.Drawing.Point(8, 43)
        Me.lblCompassAxisX.Name = "lblCompassAxisX"
        Me.lblCompassAxisX.Size = New System.Drawing.Size(50, 13)
        Me.lblCompassAxisX.TabIndex = 43
        Me.lblCompassAxisX.Text = "Compass"
        '
        'NUDAxisXRotation
        '
        Me.NUDAxisXRotation.Location = New System.Drawing.Point(120, 14)
        Me.NUDAxisXRotation.Maximum = New Decimal(New Integer() {90, 0, 0, 0})
        Me.NUDAxisXRotation.Minimum = New Decimal(New Integer() {90, 0, 0, -2147483648})
        Me.NUDAxisXRotation.Name = "NUDAxisXRotation"
        Me.NUDAxisXRotation.Size = New System.Drawing.Size(50, 21)
        Me.NUDAxisXRotation.TabIndex = 42
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.BackColor = System.Drawing.Color.Transparent
        Me.Label27.Location = New System.Drawing.Point(8, 14)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(104, 13)
        Me.Label27.TabIndex = 41
        Me.Label27.Text = "AnnotationRotation "
        '
        'TabPanelStyleChartArea
        '
        Me.TabPanelStyleChartArea.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TabPanelStyleChartArea.Location = New System.Drawing.Point(377, 2)
        Me.TabPanelStyleChartArea.Name = "TabPanelStyleChartArea"
        Me.TabPanelStyleChartArea.Size = New System.Drawing.Size(519, 170)
        Me.TabPanelStyleChartArea.TabIndex = 22
        '
        'TabStripPage1
        '
        Me.TabStripPage1.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPage1.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPage1.Caption = ""
        Me.TabStripPage1.Controls.Add(Me.TabPanelStyleDataLabel)
        Me.TabStripPage1.Controls.Add(Me.TabPanel3)
        Me.TabStripPage1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabStripPage1.Location = New System.Drawing.Point(4, 0)
        Me.TabStripPage1.Name = "TabStripPage1"
        Me.TabStripPage1.Opacity = 255
        Me.TabStripPage1.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.TabStripPage1.Size = New System.Drawing.Size(976, 174)
        Me.TabStripPage1.Speed = 8
        Me.TabStripPage1.TabIndex = 7
        '
        'TabPanelStyleDataLabel
        '
        Me.TabPanelStyleDataLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TabPanelStyleDataLabel.Location = New System.Drawing.Point(134, 2)
        Me.TabPanelStyleDataLabel.Name = "TabPanelStyleDataLabel"
        Me.TabPanelStyleDataLabel.Size = New System.Drawing.Size(590, 170)
        Me.TabPanelStyleDataLabel.TabIndex = 29
        '
        'TabPanel3
        '
        Me.TabPanel3.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanel3.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanel3.Caption = "Legend"
        Me.TabPanel3.Controls.Add(Me.NUDDatalabels)
        Me.TabPanel3.Controls.Add(Me.Label36)
        Me.TabPanel3.Controls.Add(Me.ChkDataLabelConnected)
        Me.TabPanel3.Controls.Add(Me.CboDataLabelCompass)
        Me.TabPanel3.Controls.Add(Me.Label37)
        Me.TabPanel3.Controls.Add(Me.ChkShowDataLabels)
        Me.TabPanel3.Location = New System.Drawing.Point(3, 2)
        Me.TabPanel3.Name = "TabPanel3"
        Me.TabPanel3.Opacity = 255
        Me.TabPanel3.Size = New System.Drawing.Size(127, 170)
        Me.TabPanel3.Speed = 1
        Me.TabPanel3.TabIndex = 26
        '
        'NUDDatalabels
        '
        Me.NUDDatalabels.Location = New System.Drawing.Point(57, 71)
        Me.NUDDatalabels.Name = "NUDDatalabels"
        Me.NUDDatalabels.Size = New System.Drawing.Size(40, 21)
        Me.NUDDatalabels.TabIndex = 50
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.BackColor = System.Drawing.Color.Transparent
        Me.Label36.Location = New System.Drawing.Point(7, 75)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(38, 13)
        Me.Label36.TabIndex = 49
        Me.Label36.Text = "Offset"
        '
        'ChkDataLabelConnected
        '
        Me.ChkDataLabelConnected.AutoSize = True
        Me.ChkDataLabelConnected.BackColor = System.Drawing.Color.Transparent
        Me.ChkDataLabelConnected.Location = New System.Drawing.Point(11, 115)
        Me.ChkDataLabelConnected.Name = "ChkDataLabelConnected"
        Me.ChkDataLabelConnected.Size = New System.Drawing.Size(78, 17)
        Me.ChkDataLabelConnected.TabIndex = 48
        Me.ChkDataLabelConnected.Text = "Connected"
        Me.ChkDataLabelConnected.UseVisualStyleBackColor = False
        '
        'CboDataLabelCompass
        '
        Me.CboDataLabelCompass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboDataLabelCompass.Location = New System.Drawing.Point(12, 44)
        Me.CboDataLabelCompass.Name = "CboDataLabelCompass"
        Me.CboDataLabelCompass.Size = New System.Drawing.Size(100, 21)
        Me.CboDataLabelCompass.TabIndex = 43
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.BackColor = System.Drawing.Color.Transparent
        Me.Label37.Location = New System.Drawing.Point(8, 31)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(50, 13)
        Me.Label37.TabIndex = 42
        Me.Label37.Text = "Compass"
        '
        'ChkShowDataLabels
        '
        Me.ChkShowDataLabels.AutoSize = True
        Me.ChkShowDataLabels.BackColor = System.Drawing.Color.Transparent
        Me.ChkShowDataLabels.Location = New System.Drawing.Point(7, 7)
        Me.ChkShowDataLabels.Name = "ChkShowDataLabels"
        Me.ChkShowDataLabels.Size = New System.Drawing.Size(111, 17)
        Me.ChkShowDataLabels.TabIndex = 13
        Me.ChkShowDataLabels.Text = "Show Data Labels"
        Me.ChkShowDataLabels.UseVisualStyleBackColor = False
        '
        'TabStripPageLegend
        '
        Me.TabStripPageLegend.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPageLegend.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPageLegend.Caption = ""
        Me.TabStripPageLegend.Controls.Add(Me.TabPanelStyleLegend)
        Me.TabStripPageLegend.Controls.Add(Me.TabPanelLegend)
        Me.TabStripPageLegend.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabStripPageLegend.Location = New System.Drawing.Point(4, 0)
        Me.TabStripPageLegend.Name = "TabStripPageLegend"
        Me.TabStripPageLegend.Opacity = 255
        Me.TabStripPageLegend.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.TabStripPageLegend.Size = New System.Drawing.Size(976, 174)
        Me.TabStripPageLegend.Speed = 8
        Me.TabStripPageLegend.TabIndex = 4
        '
        'TabPanelStyleLegend
        '
        Me.TabPanelStyleLegend.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TabPanelStyleLegend.Location = New System.Drawing.Point(134, 2)
        Me.TabPanelStyleLegend.Name = "TabPanelStyleLegend"
        Me.TabPanelStyleLegend.Size = New System.Drawing.Size(519, 170)
        Me.TabPanelStyleLegend.TabIndex = 28
        '
        'TabPanelLegend
        '
        Me.TabPanelLegend.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanelLegend.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanelLegend.Caption = "Legend"
        Me.TabPanelLegend.Controls.Add(Me.ChkLegendReversed)
        Me.TabPanelLegend.Controls.Add(Me.CboLegendOrientation)
        Me.TabPanelLegend.Controls.Add(Me.Label23)
        Me.TabPanelLegend.Controls.Add(Me.CboLegendCompass)
        Me.TabPanelLegend.Controls.Add(Me.Label22)
        Me.TabPanelLegend.Controls.Add(Me.ChkShowLegend)
        Me.TabPanelLegend.Location = New System.Drawing.Point(3, 2)
        Me.TabPanelLegend.Name = "TabPanelLegend"
        Me.TabPanelLegend.Opacity = 255
        Me.TabPanelLegend.Size = New System.Drawing.Size(127, 170)
        Me.TabPanelLegend.Speed = 1
        Me.TabPanelLegend.TabIndex = 25
        '
        'ChkLegendReversed
        '
        Me.ChkLegendReversed.AutoSize = True
        Me.ChkLegendReversed.BackColor = System.Drawing.Color.Transparent
        Me.ChkLegendReversed.Location = New System.Drawing.Point(11, 115)
        Me.ChkLegendReversed.Name = "ChkLegendReversed"
        Me.ChkLegendReversed.Size = New System.Drawing.Size(72, 17)
        Me.ChkLegendReversed.TabIndex = 48
        Me.ChkLegendReversed.Text = "Reversed"
        Me.ChkLegendReversed.UseVisualStyleBackColor = False
        '
        'CboLegendOrientation
        '
        Me.CboLegendOrientation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboLegendOrientation.Location = New System.Drawing.Point(12, 86)
        Me.CboLegendOrientation.Name = "CboLegendOrientation"
        Me.CboLegendOrientation.Size = New System.Drawing.Size(100, 21)
        Me.CboLegendOrientation.TabIndex = 45
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.BackColor = System.Drawing.Color.Transparent
        Me.Label23.Location = New System.Drawing.Point(9, 71)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(61, 13)
        Me.Label23.TabIndex = 44
        Me.Label23.Text = "Orientation"
        '
        'CboLegendCompass
        '
        Me.CboLegendCompass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboLegendCompass.Location = New System.Drawing.Point(12, 44)
        Me.CboLegendCompass.Name = "CboLegendCompass"
        Me.CboLegendCompass.Size = New System.Drawing.Size(100, 21)
        Me.CboLegendCompass.TabIndex = 43
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.BackColor = System.Drawing.Color.Transparent
        Me.Label22.Location = New System.Drawing.Point(8, 31)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(50, 13)
        Me.Label22.TabIndex = 42
        Me.Label22.Text = "Compass"
        '
        'ChkShowLegend
        '
        Me.ChkShowLegend.AutoSize = True
        Me.ChkShowLegend.BackColor = System.Drawing.Color.Transparent
        Me.ChkShowLegend.Checked = True
        Me.ChkShowLegend.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkShowLegend.Location = New System.Drawing.Point(7, 7)
        Me.ChkShowLegend.Name = "ChkShowLegend"
        Me.ChkShowLegend.Size = New System.Drawing.Size(90, 17)
        Me.ChkShowLegend.TabIndex = 13
        Me.ChkShowLegend.Text = "Show Legend"
        Me.ChkShowLegend.UseVisualStyleBackColor = False
        '
        'TabStripPageVisualEffects
        '
        Me.TabStripPageVisualEffects.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPageVisualEffects.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPageVisualEffects.Caption = ""
        Me.TabStripPageVisualEffects.Controls.Add(Me.GBVELight)
        Me.TabStripPageVisualEffects.Controls.Add(Me.GBVEShadow)
        Me.TabStripPageVisualEffects.Controls.Add(Me.GBVEEdge)
        Me.TabStripPageVisualEffects.Controls.Add(Me.GBVEColors)
        Me.TabStripPageVisualEffects.Controls.Add(Me.TabPanel4)
        Me.TabStripPageVisualEffects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabStripPageVisualEffects.Location = New System.Drawing.Point(4, 0)
        Me.TabStripPageVisualEffects.Name = "TabStripPageVisualEffects"
        Me.TabStripPageVisualEffects.Opacity = 255
        Me.TabStripPageVisualEffects.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.TabStripPageVisualEffects.Size = New System.Drawing.Size(976, 174)
        Me.TabStripPageVisualEffects.Speed = 8
        Me.TabStripPageVisualEffects.TabIndex = 5
        '
        'GBVELight
        '
        Me.GBVELight.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GBVELight.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GBVELight.Caption = "Light"
        Me.GBVELight.Controls.Add(Me.CboVELightShape)
        Me.GBVELight.Controls.Add(Me.Label17)
        Me.GBVELight.Controls.Add(Me.CboVELightGradient)
        Me.GBVELight.Controls.Add(Me.Label16)
        Me.GBVELight.Controls.Add(Me.NUDLightSize)
        Me.GBVELight.Controls.Add(Me.Label15)
        Me.GBVELight.Controls.Add(Me.NUDLightShift)
        Me.GBVELight.Controls.Add(Me.Label14)
        Me.GBVELight.Controls.Add(Me.NUDLightScale)
        Me.GBVELight.Controls.Add(Me.NUDLightIntensity)
        Me.GBVELight.Controls.Add(Me.NUDLightFocus)
        Me.GBVELight.Controls.Add(Me.Label11)
        Me.GBVELight.Controls.Add(Me.Label12)
        Me.GBVELight.Controls.Add(Me.Label13)
        Me.GBVELight.Location = New System.Drawing.Point(639, 2)
        Me.GBVELight.Name = "GBVELight"
        Me.GBVELight.Opacity = 255
        Me.GBVELight.Size = New System.Drawing.Size(336, 170)
        Me.GBVELight.Speed = 1
        Me.GBVELight.TabIndex = 4
        '
        'CboVELightShape
        '
        Me.CboVELightShape.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboVELightShape.Location = New System.Drawing.Point(221, 82)
        Me.CboVELightShape.Name = "CboVELightShape"
        Me.CboVELightShape.Size = New System.Drawing.Size(100, 21)
        Me.CboVELightShape.TabIndex = 51
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.Location = New System.Drawing.Point(167, 86)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(37, 13)
        Me.Label17.TabIndex = 50
        Me.Label17.Text = "Shape"
        '
        'CboVELightGradient
        '
        Me.CboVELightGradient.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboVELightGradient.Location = New System.Drawing.Point(221, 55)
        Me.CboVELightGradient.Name = "CboVELightGradient"
        Me.CboVELightGradient.Size = New System.Drawing.Size(100, 21)
        Me.CboVELightGradient.TabIndex = 49
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Location = New System.Drawing.Point(167, 59)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(48, 13)
        Me.Label16.TabIndex = 48
        Me.Label16.Text = "Gradient"
        '
        'NUDLightSize
        '
        Me.NUDLightSize.DecimalPlaces = 2
        Me.NUDLightSize.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.NUDLightSize.Location = New System.Drawing.Point(221, 27)
        Me.NUDLightSize.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NUDLightSize.Name = "NUDLightSize"
        Me.NUDLightSize.Size = New System.Drawing.Size(50, 21)
        Me.NUDLightSize.TabIndex = 47
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Location = New System.Drawing.Point(167, 31)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(26, 13)
        Me.Label15.TabIndex = 46
        Me.Label15.Text = "Size"
        '
        'NUDLightShift
        '
        Me.NUDLightShift.DecimalPlaces = 2
        Me.NUDLightShift.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.NUDLightShift.Location = New System.Drawing.Point(100, 86)
        Me.NUDLightShift.Maximum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.NUDLightShift.Name = "NUDLightShift"
        Me.NUDLightShift.Size = New System.Drawing.Size(50, 21)
        Me.NUDLightShift.TabIndex = 45
        Me.NUDLightShift.Value = New Decimal(New Integer() {5, 0, 0, 131072})
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Location = New System.Drawing.Point(17, 86)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(29, 13)
        Me.Label14.TabIndex = 44
        Me.Label14.Text = "Shift"
        '
        'NUDLightScale
        '
        Me.NUDLightScale.DecimalPlaces = 2
        Me.NUDLightScale.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.NUDLightScale.Location = New System.Drawing.Point(100, 61)
        Me.NUDLightScale.Maximum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.NUDLightScale.Name = "NUDLightScale"
        Me.NUDLightScale.Size = New System.Drawing.Size(50, 21)
        Me.NUDLightScale.TabIndex = 43
        '
        'NUDLightIntensity
        '
        Me.NUDLightIntensity.DecimalPlaces = 2
        Me.NUDLightIntensity.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.NUDLightIntensity.Location = New System.Drawing.Point(100, 37)
        Me.NUDLightIntensity.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NUDLightIntensity.Name = "NUDLightIntensity"
        Me.NUDLightIntensity.Size = New System.Drawing.Size(50, 21)
        Me.NUDLightIntensity.TabIndex = 42
        Me.NUDLightIntensity.Value = New Decimal(New Integer() {9, 0, 0, 65536})
        '
        'NUDLightFocus
        '
        Me.NUDLightFocus.DecimalPlaces = 2
        Me.NUDLightFocus.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.NUDLightFocus.Location = New System.Drawing.Point(100, 13)
        Me.NUDLightFocus.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NUDLightFocus.Name = "NUDLightFocus"
        Me.NUDLightFocus.Size = New System.Drawing.Size(50, 21)
        Me.NUDLightFocus.TabIndex = 41
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Location = New System.Drawing.Point(16, 61)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(32, 13)
        Me.Label11.TabIndex = 40
        Me.Label11.Text = "Scale"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(16, 37)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(50, 13)
        Me.Label12.TabIndex = 39
        Me.Label12.Text = "Intensity"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Location = New System.Drawing.Point(16, 13)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(35, 13)
        Me.Label13.TabIndex = 38
        Me.Label13.Text = "Focus"
        '
        'GBVEShadow
        '
        Me.GBVEShadow.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GBVEShadow.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GBVEShadow.Caption = "Shadow"
        Me.GBVEShadow.Controls.Add(Me.ChkShadowSoft)
        Me.GBVEShadow.Controls.Add(Me.NUDShadowTransperancy)
        Me.GBVEShadow.Controls.Add(Me.NUDShadowOffset)
        Me.GBVEShadow.Controls.Add(Me.Label18)
        Me.GBVEShadow.Controls.Add(Me.Label20)
        Me.GBVEShadow.Location = New System.Drawing.Point(472, 2)
        Me.GBVEShadow.Name = "GBVEShadow"
        Me.GBVEShadow.Opacity = 255
        Me.GBVEShadow.Size = New System.Drawing.Size(163, 170)
        Me.GBVEShadow.Speed = 1
        Me.GBVEShadow.TabIndex = 3
        '
        'ChkShadowSoft
        '
        Me.ChkShadowSoft.AutoSize = True
        Me.ChkShadowSoft.BackColor = System.Drawing.Color.Transparent
        Me.ChkShadowSoft.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkShadowSoft.Checked = True
        Me.ChkShadowSoft.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkShadowSoft.Location = New System.Drawing.Point(8, 42)
        Me.ChkShadowSoft.Name = "ChkShadowSoft"
        Me.ChkShadowSoft.Size = New System.Drawing.Size(46, 17)
        Me.ChkShadowSoft.TabIndex = 41
        Me.ChkShadowSoft.Text = "Soft"
        Me.ChkShadowSoft.UseVisualStyleBackColor = False
        '
        'NUDShadowTransperancy
        '
        Me.NUDShadowTransperancy.Location = New System.Drawing.Point(100, 63)
        Me.NUDShadowTransperancy.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.NUDShadowTransperancy.Name = "NUDShadowTransperancy"
        Me.NUDShadowTransperancy.Size = New System.Drawing.Size(50, 21)
        Me.NUDShadowTransperancy.TabIndex = 40
        Me.NUDShadowTransperancy.Value = New Decimal(New Integer() {25, 0, 0, 0})
        '
        'NUDShadowOffset
        '
        Me.NUDShadowOffset.DecimalPlaces = 2
        Me.NUDShadowOffset.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.NUDShadowOffset.Location = New System.Drawing.Point(100, 15)
        Me.NUDShadowOffset.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NUDShadowOffset.Name = "NUDShadowOffset"
        Me.NUDShadowOffset.Size = New System.Drawing.Size(50, 21)
        Me.NUDShadowOffset.TabIndex = 39
        Me.NUDShadowOffset.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.BackColor = System.Drawing.Color.Transparent
        Me.Label18.Location = New System.Drawing.Point(7, 63)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(73, 13)
        Me.Label18.TabIndex = 38
        Me.Label18.Text = "Transparency"
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.Color.Transparent
        Me.Label20.Location = New System.Drawing.Point(7, 15)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(64, 16)
        Me.Label20.TabIndex = 37
        Me.Label20.Text = "Offset"
        '
        'GBVEEdge
        '
        Me.GBVEEdge.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GBVEEdge.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GBVEEdge.Caption = "Edge"
        Me.GBVEEdge.Controls.Add(Me.NUDEdgeWidth)
        Me.GBVEEdge.Controls.Add(Me.NUDEdgeRounding)
        Me.GBVEEdge.Controls.Add(Me.NUDEdgeAngle)
        Me.GBVEEdge.Controls.Add(Me.Label6)
        Me.GBVEEdge.Controls.Add(Me.Label9)
        Me.GBVEEdge.Controls.Add(Me.Label10)
        Me.GBVEEdge.Location = New System.Drawing.Point(305, 2)
        Me.GBVEEdge.Name = "GBVEEdge"
        Me.GBVEEdge.Opacity = 255
        Me.GBVEEdge.Size = New System.Drawing.Size(163, 170)
        Me.GBVEEdge.Speed = 1
        Me.GBVEEdge.TabIndex = 2
        '
        'NUDEdgeWidth
        '
        Me.NUDEdgeWidth.DecimalPlaces = 2
        Me.NUDEdgeWidth.Increment = New Decimal(New Integer() {5, 0, 0, 131072})
        Me.NUDEdgeWidth.Location = New System.Drawing.Point(100, 60)
        Me.NUDEdgeWidth.Maximum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.NUDEdgeWidth.Name = "NUDEdgeWidth"
        Me.NUDEdgeWidth.Size = New System.Drawing.Size(50, 21)
        Me.NUDEdgeWidth.TabIndex = 41
        Me.NUDEdgeWidth.Value = New Decimal(New Integer() {15, 0, 0, 131072})
        '
        'NUDEdgeRounding
        '
        Me.NUDEdgeRounding.Location = New System.Drawing.Point(100, 36)
        Me.NUDEdgeRounding.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NUDEdgeRounding.Name = "NUDEdgeRounding"
        Me.NUDEdgeRounding.Size = New System.Drawing.Size(40, 21)
        Me.NUDEdgeRounding.TabIndex = 40
        '
        'NUDEdgeAngle
        '
        Me.NUDEdgeAngle.Location = New System.Drawing.Point(100, 12)
        Me.NUDEdgeAngle.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        Me.NUDEdgeAngle.Minimum = New Decimal(New Integer() {180, 0, 0, -2147483648})
        Me.NUDEdgeAngle.Name = "NUDEdgeAngle"
        Me.NUDEdgeAngle.Size = New System.Drawing.Size(40, 21)
        Me.NUDEdgeAngle.TabIndex = 39
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(9, 60)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 16)
        Me.Label6.TabIndex = 38
        Me.Label6.Text = "Width"
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(9, 36)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(64, 16)
        Me.Label9.TabIndex = 37
        Me.Label9.Text = "Rounding"
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(9, 12)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(64, 16)
        Me.Label10.TabIndex = 36
        Me.Label10.Text = "Angle"
        '
        'GBVEColors
        '
        Me.GBVEColors.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GBVEColors.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.GBVEColors.Caption = "Colors"
        Me.GBVEColors.Controls.Add(Me.NUDColorsHueshift)
        Me.GBVEColors.Controls.Add(Me.NUDColorsSaturation)
        Me.GBVEColors.Controls.Add(Me.NUDColorsBrightness)
        Me.GBVEColors.Controls.Add(Me.Label3)
        Me.GBVEColors.Controls.Add(Me.Label4)
        Me.GBVEColors.Controls.Add(Me.Label5)
        Me.GBVEColors.Location = New System.Drawing.Point(154, 2)
        Me.GBVEColors.Name = "GBVEColors"
        Me.GBVEColors.Opacity = 255
        Me.GBVEColors.Size = New System.Drawing.Size(147, 170)
        Me.GBVEColors.Speed = 1
        Me.GBVEColors.TabIndex = 1
        '
        'NUDColorsHueshift
        '
        Me.NUDColorsHueshift.Location = New System.Drawing.Point(100, 61)
        Me.NUDColorsHueshift.Maximum = New Decimal(New Integer() {359, 0, 0, 0})
        Me.NUDColorsHueshift.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.NUDColorsHueshift.Name = "NUDColorsHueshift"
        Me.NUDColorsHueshift.Size = New System.Drawing.Size(40, 21)
        Me.NUDColorsHueshift.TabIndex = 41
        '
        'NUDColorsSaturation
        '
        Me.NUDColorsSaturation.Location = New System.Drawing.Point(100, 37)
        Me.NUDColorsSaturation.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.NUDColorsSaturation.Name = "NUDColorsSaturation"
        Me.NUDColorsSaturation.Size = New System.Drawing.Size(40, 21)
        Me.NUDColorsSaturation.TabIndex = 40
        '
        'NUDColorsBrightness
        '
        Me.NUDColorsBrightness.Location = New System.Drawing.Point(100, 13)
        Me.NUDColorsBrightness.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.NUDColorsBrightness.Name = "NUDColorsBrightness"
        Me.NUDColorsBrightness.Size = New System.Drawing.Size(40, 21)
        Me.NUDColorsBrightness.TabIndex = 39
        Me.NUDColorsBrightness.Value = New Decimal(New Integer() {25, 0, 0, -2147483648})
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(11, 61)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 16)
        Me.Label3.TabIndex = 38
        Me.Label3.Text = "HueShift"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(11, 37)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 16)
        Me.Label4.TabIndex = 37
        Me.Label4.Text = "Saturation"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(11, 13)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 16)
        Me.Label5.TabIndex = 36
        Me.Label5.Text = "Brightness"
        '
        'TabPanel4
        '
        Me.TabPanel4.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanel4.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanel4.Caption = "General"
        Me.TabPanel4.Controls.Add(Me.ChkEnableVisualEffects)
        Me.TabPanel4.Location = New System.Drawing.Point(3, 2)
        Me.TabPanel4.Name = "TabPanel4"
        Me.TabPanel4.Opacity = 255
        Me.TabPanel4.Size = New System.Drawing.Size(147, 170)
        Me.TabPanel4.Speed = 1
        Me.TabPanel4.TabIndex = 0
        '
        'ChkEnableVisualEffects
        '
        Me.ChkEnableVisualEffects.AutoSize = True
        Me.ChkEnableVisualEffects.BackColor = System.Drawing.Color.Transparent
        Me.ChkEnableVisualEffects.Checked = True
        Me.ChkEnableVisualEffects.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkEnableVisualEffects.Location = New System.Drawing.Point(9, 12)
        Me.ChkEnableVisualEffects.Name = "ChkEnableVisualEffects"
        Me.ChkEnableVisualEffects.Size = New System.Drawing.Size(125, 17)
        Me.ChkEnableVisualEffects.TabIndex = 16
        Me.ChkEnableVisualEffects.Text = "Enable Visual Effects"
        Me.ChkEnableVisualEffects.UseVisualStyleBackColor = False
        '
        'TabStripPagePlotArea
        '
        Me.TabStripPagePlotArea.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPagePlotArea.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPagePlotArea.Caption = ""
        Me.TabStripPagePlotArea.Controls.Add(Me.TabPanelPiePlotArea)
        Me.TabStripPagePlotArea.Controls.Add(Me.TabPanelStylePlotArea)
        Me.TabStripPagePlotArea.Controls.Add(Me.TabPanelBarPlotArea)
        Me.TabStripPagePlotArea.Controls.Add(Me.TabPanelFillStylePlotArea)
        Me.TabStripPagePlotArea.Controls.Add(Me.Panel3DEffect)
        Me.TabStripPagePlotArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabStripPagePlotArea.Location = New System.Drawing.Point(4, 0)
        Me.TabStripPagePlotArea.Name = "TabStripPagePlotArea"
        Me.TabStripPagePlotArea.Opacity = 255
        Me.TabStripPagePlotArea.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.TabStripPagePlotArea.Size = New System.Drawing.Size(976, 174)
        Me.TabStripPagePlotArea.Speed = 8
        Me.TabStripPagePlotArea.TabIndex = 1
        '
        'TabPanelPiePlotArea
        '
        Me.TabPanelPiePlotArea.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanelPiePlotArea.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanelPiePlotArea.Caption = "Pie"
        Me.TabPanelPiePlotArea.Controls.Add(Me.NUDPieStart)
        Me.TabPanelPiePlotArea.Controls.Add(Me.Label26)
        Me.TabPanelPiePlotArea.Controls.Add(Me.NUDPieOffset)
        Me.TabPanelPiePlotArea.Controls.Add(Me.Label25)
        Me.TabPanelPiePlotArea.Controls.Add(Me.NUDPieInnerRadius)
        Me.TabPanelPiePlotArea.Controls.Add(Me.Label24)
        Me.TabPanelPiePlotArea.Location = New System.Drawing.Point(506, 2)
        Me.TabPanelPiePlotArea.Name = "TabPanelPiePlotArea"
        Me.TabPanelPiePlotArea.Opacity = 255
        Me.TabPanelPiePlotArea.Size = New System.Drawing.Size(142, 170)
        Me.TabPanelPiePlotArea.Speed = 1
        Me.TabPanelPiePlotArea.TabIndex = 31
        '
        'NUDPieStart
        '
        Me.NUDPieStart.Location = New System.Drawing.Point(80, 57)
        Me.NUDPieStart.Maximum = New Decimal(New Integer() {66, 0, 0, 0})
        Me.NUDPieStart.Name = "NUDPieStart"
        Me.NUDPieStart.Size = New System.Drawing.Size(40, 21)
        Me.NUDPieStart.TabIndex = 39
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.BackColor = System.Drawing.Color.Transparent
        Me.Label26.Location = New System.Drawing.Point(10, 57)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(31, 13)
        Me.Label26.TabIndex = 38
        Me.Label26.Text = "Start"
        '
        'NUDPieOffset
        '
        Me.NUDPieOffset.Location = New System.Drawing.Point(80, 35)
        Me.NUDPieOffset.Name = "NUDPieOffset"
        Me.NUDPieOffset.Size = New System.Drawing.Size(40, 21)
        Me.NUDPieOffset.TabIndex = 37
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.BackColor = System.Drawing.Color.Transparent
        Me.Label25.Location = New System.Drawing.Point(8, 35)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(38, 13)
        Me.Label25.TabIndex = 36
        Me.Label25.Text = "Offset"
        '
        'NUDPieInnerRadius
        '
        Me.NUDPieInnerRadius.Location = New System.Drawing.Point(80, 13)
        Me.NUDPieInnerRadius.Name = "NUDPieInnerRadius"
        Me.NUDPieInnerRadius.Size = New System.Drawing.Size(40, 21)
        Me.NUDPieInnerRadius.TabIndex = 35
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.BackColor = System.Drawing.Color.Transparent
        Me.Label24.Location = New System.Drawing.Point(8, 13)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(65, 13)
        Me.Label24.TabIndex = 34
        Me.Label24.Text = "InnerRadius"
        '
        'TabPanelStylePlotArea
        '
        Me.TabPanelStylePlotArea.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanelStylePlotArea.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanelStylePlotArea.Caption = "Style"
        Me.TabPanelStylePlotArea.Controls.Add(Me.ChkPlotAreaBoxed)
        Me.TabPanelStylePlotArea.Controls.Add(Me.CboHatch)
        Me.TabPanelStylePlotArea.Controls.Add(Me.Label30)
        Me.TabPanelStylePlotArea.Controls.Add(Me.ButtonLegendForeColor)
        Me.TabPanelStylePlotArea.Controls.Add(Me.TBForecolor)
        Me.TabPanelStylePlotArea.Controls.Add(Me.LabelForeColor)
        Me.TabPanelStylePlotArea.Controls.Add(Me.CboGradient)
        Me.TabPanelStylePlotArea.Controls.Add(Me.Label31)
        Me.TabPanelStylePlotArea.Controls.Add(Me.ButtonLegendBackColor2)
        Me.TabPanelStylePlotArea.Controls.Add(Me.ButtonLegendBackcolor1)
        Me.TabPanelStylePlotArea.Controls.Add(Me.TBBackColor2)
        Me.TabPanelStylePlotArea.Controls.Add(Me.Label34)
        Me.TabPanelStylePlotArea.Controls.Add(Me.TBBackColor1)
        Me.TabPanelStylePlotArea.Controls.Add(Me.Label35)
        Me.TabPanelStylePlotArea.Location = New System.Drawing.Point(652, 2)
        Me.TabPanelStylePlotArea.Name = "TabPanelStylePlotArea"
        Me.TabPanelStylePlotArea.Opacity = 255
        Me.TabPanelStylePlotArea.Size = New System.Drawing.Size(268, 170)
        Me.TabPanelStylePlotArea.Speed = 1
        Me.TabPanelStylePlotArea.TabIndex = 30
        '
        'ChkPlotAreaBoxed
        '
        Me.ChkPlotAreaBoxed.AutoSize = True
        Me.ChkPlotAreaBoxed.BackColor = System.Drawing.Color.Transparent
        Me.ChkPlotAreaBoxed.Location = New System.Drawing.Point(11, 128)
        Me.ChkPlotAreaBoxed.Name = "ChkPlotAreaBoxed"
        Me.ChkPlotAreaBoxed.Size = New System.Drawing.Size(56, 17)
        Me.ChkPlotAreaBoxed.TabIndex = 79
        Me.ChkPlotAreaBoxed.Text = "Boxed"
        Me.ChkPlotAreaBoxed.UseVisualStyleBackColor = False
        '
        'CboHatch
        '
        Me.CboHatch.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboHatch.Location = New System.Drawing.Point(80, 105)
        Me.CboHatch.Name = "CboHatch"
        Me.CboHatch.Size = New System.Drawing.Size(177, 21)
        Me.CboHatch.TabIndex = 78
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.BackColor = System.Drawing.Color.Transparent
        Me.Label30.Location = New System.Drawing.Point(8, 108)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(35, 13)
        Me.Label30.TabIndex = 77
        Me.Label30.Text = "Hatch"
        '
        'ButtonLegendForeColor
        '
        Me.ButtonLegendForeColor.Location = New System.Drawing.Point(176, 55)
        Me.ButtonLegendForeColor.Name = "ButtonLegendForeColor"
        Me.ButtonLegendForeColor.Size = New System.Drawing.Size(82, 24)
        Me.ButtonLegendForeColor.TabIndex = 76
        Me.ButtonLegendForeColor.Text = "Select..."
        Me.ButtonLegendForeColor.UseVisualStyleBackColor = True
        '
        'TBForecolor
        '
        Me.TBForecolor.BackColor = System.Drawing.SystemColors.WindowText
        Me.TBForecolor.Location = New System.Drawing.Point(80, 55)
        Me.TBForecolor.Name = "TBForecolor"
        Me.TBForecolor.ReadOnly = True
        Me.TBForecolor.Size = New System.Drawing.Size(88, 21)
        Me.TBForecolor.TabIndex = 75
        '
        'LabelForeColor
        '
        Me.LabelForeColor.BackColor = System.Drawing.Color.Transparent
        Me.LabelForeColor.Location = New System.Drawing.Point(8, 60)
        Me.LabelForeColor.Name = "LabelForeColor"
        Me.LabelForeColor.Size = New System.Drawing.Size(64, 16)
        Me.LabelForeColor.TabIndex = 74
        Me.LabelForeColor.Text = "ForeColor"
        '
        'CboGradient
        '
        Me.CboGradient.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboGradient.Location = New System.Drawing.Point(80, 82)
        Me.CboGradient.Name = "CboGradient"
        Me.CboGradient.Size = New System.Drawing.Size(177, 21)
        Me.CboGradient.TabIndex = 70
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.BackColor = System.Drawing.Color.Transparent
        Me.Label31.Location = New System.Drawing.Point(8, 85)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(48, 13)
        Me.Label31.TabIndex = 69
        Me.Label31.Text = "Gradient"
        '
        'ButtonLegendBackColor2
        '
        Me.ButtonLegendBackColor2.Location = New System.Drawing.Point(176, 29)
        Me.ButtonLegendBackColor2.Name = "ButtonLegendBackColor2"
        Me.ButtonLegendBackColor2.Size = New System.Drawing.Size(82, 24)
        Me.ButtonLegendBackColor2.TabIndex = 68
        Me.ButtonLegendBackColor2.Text = "Select..."
        Me.ButtonLegendBackColor2.UseVisualStyleBackColor = True
        '
        'ButtonLegendBackcolor1
        '
        Me.ButtonLegendBackcolor1.Location = New System.Drawing.Point(176, 5)
        Me.ButtonLegendBackcolor1.Name = "ButtonLegendBackcolor1"
        Me.ButtonLegendBackcolor1.Size = New System.Drawing.Size(82, 24)
        Me.ButtonLegendBackcolor1.TabIndex = 67
        Me.ButtonLegendBackcolor1.Text = "Select..."
        Me.ButtonLegendBackcolor1.UseVisualStyleBackColor = True
        '
        'TBBackColor2
        '
        Me.TBBackColor2.BackColor = System.Drawing.SystemColors.ControlLight
        Me.TBBackColor2.Location = New System.Drawing.Point(80, 31)
        Me.TBBackColor2.Name = "TBBackColor2"
        Me.TBBackColor2.ReadOnly = True
        Me.TBBackColor2.Size = New System.Drawing.Size(88, 21)
        Me.TBBackColor2.TabIndex = 66
        '
        'Label34
        '
        Me.Label34.BackColor = System.Drawing.Color.Transparent
        Me.Label34.Location = New System.Drawing.Point(8, 35)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(64, 16)
        Me.Label34.TabIndex = 65
        Me.Label34.Text = "BackColor 2"
        '
        'TBBackColor1
        '
        Me.TBBackColor1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.TBBackColor1.Location = New System.Drawing.Point(80, 8)
        Me.TBBackColor1.Name = "TBBackColor1"
        Me.TBBackColor1.ReadOnly = True
        Me.TBBackColor1.Size = New System.Drawing.Size(88, 21)
        Me.TBBackColor1.TabIndex = 63
        '
        'Label35
        '
        Me.Label35.BackColor = System.Drawing.Color.Transparent
        Me.Label35.Location = New System.Drawing.Point(8, 12)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(64, 16)
        Me.Label35.TabIndex = 62
        Me.Label35.Text = "BackColor 1"
        '
        'TabPanelBarPlotArea
        '
        Me.TabPanelBarPlotArea.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanelBarPlotArea.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanelBarPlotArea.Caption = "Bar"
        Me.TabPanelBarPlotArea.Controls.Add(Me.ChkBarIs100Percent)
        Me.TabPanelBarPlotArea.Controls.Add(Me.GroupBox4)
        Me.TabPanelBarPlotArea.Controls.Add(Me.CboBarAppearance)
        Me.TabPanelBarPlotArea.Controls.Add(Me.Label19)
        Me.TabPanelBarPlotArea.Controls.Add(Me.ChkBarMultirow)
        Me.TabPanelBarPlotArea.Location = New System.Drawing.Point(322, 2)
        Me.TabPanelBarPlotArea.Name = "TabPanelBarPlotArea"
        Me.TabPanelBarPlotArea.Opacity = 255
        Me.TabPanelBarPlotArea.Size = New System.Drawing.Size(180, 170)
        Me.TabPanelBarPlotArea.Speed = 1
        Me.TabPanelBarPlotArea.TabIndex = 25
        '
        'ChkBarIs100Percent
        '
        Me.ChkBarIs100Percent.AutoSize = True
        Me.ChkBarIs100Percent.BackColor = System.Drawing.Color.Transparent
        Me.ChkBarIs100Percent.Location = New System.Drawing.Point(13, 128)
        Me.ChkBarIs100Percent.Name = "ChkBarIs100Percent"
        Me.ChkBarIs100Percent.Size = New System.Drawing.Size(58, 17)
        Me.ChkBarIs100Percent.TabIndex = 41
        Me.ChkBarIs100Percent.Text = "100 %"
        Me.ChkBarIs100Percent.UseVisualStyleBackColor = False
        Me.ChkBarIs100Percent.Visible = False
        '
        'GroupBox4
        '
        Me.GroupBox4.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox4.Controls.Add(Me.NUBBarClusterWidth)
        Me.GroupBox4.Controls.Add(Me.NUBBarClusterOverlap)
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Controls.Add(Me.Label1)
        Me.GroupBox4.Location = New System.Drawing.Point(11, 31)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(128, 65)
        Me.GroupBox4.TabIndex = 40
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Cluster"
        '
        'NUBBarClusterWidth
        '
        Me.NUBBarClusterWidth.Location = New System.Drawing.Point(76, 38)
        Me.NUBBarClusterWidth.Name = "NUBBarClusterWidth"
        Me.NUBBarClusterWidth.Size = New System.Drawing.Size(40, 21)
        Me.NUBBarClusterWidth.TabIndex = 7
        Me.NUBBarClusterWidth.Value = New Decimal(New Integer() {80, 0, 0, 0})
        '
        'NUBBarClusterOverlap
        '
        Me.NUBBarClusterOverlap.Location = New System.Drawing.Point(76, 16)
        Me.NUBBarClusterOverlap.Name = "NUBBarClusterOverlap"
        Me.NUBBarClusterOverlap.Size = New System.Drawing.Size(40, 21)
        Me.NUBBarClusterOverlap.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(35, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Width"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Overlap"
        '
        'CboBarAppearance
        '
        Me.CboBarAppearance.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboBarAppearance.Location = New System.Drawing.Point(84, 6)
        Me.CboBarAppearance.Name = "CboBarAppearance"
        Me.CboBarAppearance.Size = New System.Drawing.Size(85, 21)
        Me.CboBarAppearance.TabIndex = 39
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.BackColor = System.Drawing.Color.Transparent
        Me.Label19.Location = New System.Drawing.Point(10, 9)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(65, 13)
        Me.Label19.TabIndex = 38
        Me.Label19.Text = "Appearance"
        '
        'ChkBarMultirow
        '
        Me.ChkBarMultirow.AutoSize = True
        Me.ChkBarMultirow.BackColor = System.Drawing.Color.Transparent
        Me.ChkBarMultirow.Location = New System.Drawing.Point(13, 105)
        Me.ChkBarMultirow.Name = "ChkBarMultirow"
        Me.ChkBarMultirow.Size = New System.Drawing.Size(104, 17)
        Me.ChkBarMultirow.TabIndex = 37
        Me.ChkBarMultirow.Text = "Enable MultiRow"
        Me.ChkBarMultirow.UseVisualStyleBackColor = False
        '
        'TabPanelFillStylePlotArea
        '
        Me.TabPanelFillStylePlotArea.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanelFillStylePlotArea.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanelFillStylePlotArea.Caption = "Fill Style"
        Me.TabPanelFillStylePlotArea.Controls.Add(Me.NUDFillStyleAlpha)
        Me.TabPanelFillStylePlotArea.Controls.Add(Me.Label21)
        Me.TabPanelFillStylePlotArea.Location = New System.Drawing.Point(176, 2)
        Me.TabPanelFillStylePlotArea.Name = "TabPanelFillStylePlotArea"
        Me.TabPanelFillStylePlotArea.Opacity = 255
        Me.TabPanelFillStylePlotArea.Size = New System.Drawing.Size(142, 170)
        Me.TabPanelFillStylePlotArea.Speed = 1
        Me.TabPanelFillStylePlotArea.TabIndex = 24
        '
        'NUDFillStyleAlpha
        '
        Me.NUDFillStyleAlpha.Increment = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NUDFillStyleAlpha.Location = New System.Drawing.Point(60, 5)
        Me.NUDFillStyleAlpha.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.NUDFillStyleAlpha.Name = "NUDFillStyleAlpha"
        Me.NUDFillStyleAlpha.Size = New System.Drawing.Size(40, 21)
        Me.NUDFillStyleAlpha.TabIndex = 35
        Me.NUDFillStyleAlpha.Value = New Decimal(New Integer() {255, 0, 0, 0})
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.BackColor = System.Drawing.Color.Transparent
        Me.Label21.Location = New System.Drawing.Point(5, 8)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(34, 13)
        Me.Label21.TabIndex = 34
        Me.Label21.Text = "Alpha"
        '
        'Panel3DEffect
        '
        Me.Panel3DEffect.BackColor = System.Drawing.Color.Transparent
        Me.Panel3DEffect.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Panel3DEffect.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.Panel3DEffect.Caption = "3D Effect"
        Me.Panel3DEffect.Controls.Add(Me.ud3DRotation)
        Me.Panel3DEffect.Controls.Add(Me.ud3DElevation)
        Me.Panel3DEffect.Controls.Add(Me.ud3DDepth)
        Me.Panel3DEffect.Controls.Add(Me.cbo3DShading)
        Me.Panel3DEffect.Controls.Add(Me.LabelShading)
        Me.Panel3DEffect.Controls.Add(Me.LabelRotation)
        Me.Panel3DEffect.Controls.Add(Me.LabelElevation)
        Me.Panel3DEffect.Controls.Add(Me.LabelDepth)
        Me.Panel3DEffect.Controls.Add(Me.Chk3DShow)
        Me.Panel3DEffect.Location = New System.Drawing.Point(3, 2)
        Me.Panel3DEffect.Name = "Panel3DEffect"
        Me.Panel3DEffect.Opacity = 255
        Me.Panel3DEffect.Size = New System.Drawing.Size(169, 170)
        Me.Panel3DEffect.Speed = 1
        Me.Panel3DEffect.TabIndex = 20
        '
        'ud3DRotation
        '
        Me.ud3DRotation.Enabled = False
        Me.ud3DRotation.Location = New System.Drawing.Point(69, 88)
        Me.ud3DRotation.Minimum = New Decimal(New Integer() {100, 0, 0, -2147483648})
        Me.ud3DRotation.Name = "ud3DRotation"
        Me.ud3DRotation.Size = New System.Drawing.Size(40, 21)
        Me.ud3DRotation.TabIndex = 29
        Me.ud3DRotation.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'ud3DElevation
        '
        Me.ud3DElevation.Enabled = False
        Me.ud3DElevation.Location = New System.Drawing.Point(69, 64)
        Me.ud3DElevation.Name = "ud3DElevation"
        Me.ud3DElevation.Size = New System.Drawing.Size(40, 21)
        Me.ud3DElevation.TabIndex = 28
        Me.ud3DElevation.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'ud3DDepth
        '
        Me.ud3DDepth.Enabled = False
        Me.ud3DDepth.Location = New System.Drawing.Point(69, 40)
        Me.ud3DDepth.Name = "ud3DDepth"
        Me.ud3DDepth.Size = New System.Drawing.Size(40, 21)
        Me.ud3DDepth.TabIndex = 27
        Me.ud3DDepth.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'cbo3DShading
        '
        Me.cbo3DShading.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbo3DShading.Enabled = False
        Me.cbo3DShading.Location = New System.Drawing.Point(69, 113)
        Me.cbo3DShading.Name = "cbo3DShading"
        Me.cbo3DShading.Size = New System.Drawing.Size(85, 21)
        Me.cbo3DShading.TabIndex = 26
        '
        'LabelShading
        '
        Me.LabelShading.AutoSize = True
        Me.LabelShading.BackColor = System.Drawing.Color.Transparent
        Me.LabelShading.Location = New System.Drawing.Point(10, 113)
        Me.LabelShading.Name = "LabelShading"
        Me.LabelShading.Size = New System.Drawing.Size(45, 13)
        Me.LabelShading.TabIndex = 25
        Me.LabelShading.Text = "Shading"
        '
        'LabelRotation
        '
        Me.LabelRotation.AutoSize = True
        Me.LabelRotation.BackColor = System.Drawing.Color.Transparent
        Me.LabelRotation.Location = New System.Drawing.Point(10, 90)
        Me.LabelRotation.Name = "LabelRotation"
        Me.LabelRotation.Size = New System.Drawing.Size(48, 13)
        Me.LabelRotation.TabIndex = 24
        Me.LabelRotation.Text = "Rotation"
        '
        'LabelElevation
        '
        Me.LabelElevation.AutoSize = True
        Me.LabelElevation.BackColor = System.Drawing.Color.Transparent
        Me.LabelElevation.Location = New System.Drawing.Point(10, 67)
        Me.LabelElevation.Name = "LabelElevation"
        Me.LabelElevation.Size = New System.Drawing.Size(51, 13)
        Me.LabelElevation.TabIndex = 23
        Me.LabelElevation.Text = "Elevation"
        '
        'LabelDepth
        '
        Me.LabelDepth.AutoSize = True
        Me.LabelDepth.BackColor = System.Drawing.Color.Transparent
        Me.LabelDepth.Location = New System.Drawing.Point(10, 44)
        Me.LabelDepth.Name = "LabelDepth"
        Me.LabelDepth.Size = New System.Drawing.Size(36, 13)
        Me.LabelDepth.TabIndex = 22
        Me.LabelDepth.Text = "Depth"
        '
        'Chk3DShow
        '
        Me.Chk3DShow.BackColor = System.Drawing.Color.Transparent
        Me.Chk3DShow.Location = New System.Drawing.Point(13, 12)
        Me.Chk3DShow.Name = "Chk3DShow"
        Me.Chk3DShow.Size = New System.Drawing.Size(124, 16)
        Me.Chk3DShow.TabIndex = 14
        Me.Chk3DShow.Text = "Show 3D view"
        Me.Chk3DShow.UseVisualStyleBackColor = False
        '
        'TabStripPageFooter
        '
        Me.TabStripPageFooter.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPageFooter.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPageFooter.Caption = ""
        Me.TabStripPageFooter.Controls.Add(Me.TabPanelStyleFooter)
        Me.TabStripPageFooter.Controls.Add(Me.TabPanel5)
        Me.TabStripPageFooter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabStripPageFooter.Location = New System.Drawing.Point(4, 0)
        Me.TabStripPageFooter.Name = "TabStripPageFooter"
        Me.TabStripPageFooter.Opacity = 255
        Me.TabStripPageFooter.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.TabStripPageFooter.Size = New System.Drawing.Size(976, 174)
        Me.TabStripPageFooter.Speed = 8
        Me.TabStripPageFooter.TabIndex = 3
        '
        'TabPanelStyleFooter
        '
        Me.TabPanelStyleFooter.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TabPanelStyleFooter.Location = New System.Drawing.Point(244, 2)
        Me.TabPanelStyleFooter.Name = "TabPanelStyleFooter"
        Me.TabPanelStyleFooter.Size = New System.Drawing.Size(519, 170)
        Me.TabPanelStyleFooter.TabIndex = 28
        '
        'TabPanel5
        '
        Me.TabPanel5.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanel5.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanel5.Caption = "Footer"
        Me.TabPanel5.Controls.Add(Me.TextBoxFooter)
        Me.TabPanel5.Controls.Add(Me.Label7)
        Me.TabPanel5.Controls.Add(Me.CboFooterCompass)
        Me.TabPanel5.Controls.Add(Me.Label8)
        Me.TabPanel5.Controls.Add(Me.ChkShowFooter)
        Me.TabPanel5.Location = New System.Drawing.Point(3, 2)
        Me.TabPanel5.Name = "TabPanel5"
        Me.TabPanel5.Opacity = 255
        Me.TabPanel5.Size = New System.Drawing.Size(238, 170)
        Me.TabPanel5.Speed = 1
        Me.TabPanel5.TabIndex = 27
        '
        'TextBoxFooter
        '
        Me.TextBoxFooter.BackColor = System.Drawing.Color.White
        Me.TextBoxFooter.Location = New System.Drawing.Point(13, 71)
        Me.TextBoxFooter.Multiline = True
        Me.TextBoxFooter.Name = "TextBoxFooter"
        Me.TextBoxFooter.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxFooter.Size = New System.Drawing.Size(213, 73)
        Me.TextBoxFooter.TabIndex = 74
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(10, 54)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(29, 13)
        Me.Label7.TabIndex = 73
        Me.Label7.Text = "Text"
        '
        'CboFooterCompass
        '
        Me.CboFooterCompass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboFooterCompass.Location = New System.Drawing.Point(69, 26)
        Me.CboFooterCompass.Name = "CboFooterCompass"
        Me.CboFooterCompass.Size = New System.Drawing.Size(100, 21)
        Me.CboFooterCompass.TabIndex = 43
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(8, 31)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(50, 13)
        Me.Label8.TabIndex = 42
        Me.Label8.Text = "Compass"
        '
        'ChkShowFooter
        '
        Me.ChkShowFooter.AutoSize = True
        Me.ChkShowFooter.BackColor = System.Drawing.Color.Transparent
        Me.ChkShowFooter.Checked = True
        Me.ChkShowFooter.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkShowFooter.Location = New System.Drawing.Point(7, 7)
        Me.ChkShowFooter.Name = "ChkShowFooter"
        Me.ChkShowFooter.Size = New System.Drawing.Size(87, 17)
        Me.ChkShowFooter.TabIndex = 13
        Me.ChkShowFooter.Text = "Show Footer"
        Me.ChkShowFooter.UseVisualStyleBackColor = False
        '
        'TabStripPageHeader
        '
        Me.TabStripPageHeader.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPageHeader.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabStripPageHeader.Caption = ""
        Me.TabStripPageHeader.Controls.Add(Me.TabPanelStyleHeader)
        Me.TabStripPageHeader.Controls.Add(Me.TabPanel8)
        Me.TabStripPageHeader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabStripPageHeader.Location = New System.Drawing.Point(4, 0)
        Me.TabStripPageHeader.Name = "TabStripPageHeader"
        Me.TabStripPageHeader.Opacity = 255
        Me.TabStripPageHeader.Padding = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.TabStripPageHeader.Size = New System.Drawing.Size(976, 174)
        Me.TabStripPageHeader.Speed = 8
        Me.TabStripPageHeader.TabIndex = 2
        '
        'TabPanelStyleHeader
        '
        Me.TabPanelStyleHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.TabPanelStyleHeader.Location = New System.Drawing.Point(245, 2)
        Me.TabPanelStyleHeader.Name = "TabPanelStyleHeader"
        Me.TabPanelStyleHeader.Size = New System.Drawing.Size(519, 170)
        Me.TabPanelStyleHeader.TabIndex = 27
        '
        'TabPanel8
        '
        Me.TabPanel8.BaseColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanel8.BaseColorOn = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.TabPanel8.Caption = "Header"
        Me.TabPanel8.Controls.Add(Me.TextBoxHeader)
        Me.TabPanel8.Controls.Add(Me.Label32)
        Me.TabPanel8.Controls.Add(Me.CboHeaderCompass)
        Me.TabPanel8.Controls.Add(Me.Label33)
        Me.TabPanel8.Controls.Add(Me.ChkShowHeader)
        Me.TabPanel8.Location = New System.Drawing.Point(3, 2)
        Me.TabPanel8.Name = "TabPanel8"
        Me.TabPanel8.Opacity = 255
        Me.TabPanel8.Size = New System.Drawing.Size(238, 170)
        Me.TabPanel8.Speed = 1
        Me.TabPanel8.TabIndex = 26
        '
        'TextBoxHeader
        '
        Me.TextBoxHeader.BackColor = System.Drawing.Color.White
        Me.TextBoxHeader.Location = New System.Drawing.Point(13, 71)
        Me.TextBoxHeader.Multiline = True
        Me.TextBoxHeader.Name = "TextBoxHeader"
        Me.TextBoxHeader.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxHeader.Size = New System.Drawing.Size(213, 73)
        Me.TextBoxHeader.TabIndex = 74
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.BackColor = System.Drawing.Color.Transparent
        Me.Label32.Location = New System.Drawing.Point(10, 54)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(29, 13)
        Me.Label32.TabIndex = 73
        Me.Label32.Text = "Text"
        '
        'CboHeaderCompass
        '
        Me.CboHeaderCompass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboHeaderCompass.Location = New System.Drawing.Point(69, 26)
        Me.CboHeaderCompass.Name = "CboHeaderCompass"
        Me.CboHeaderCompass.Size = New System.Drawing.Size(100, 21)
        Me.CboHeaderCompass.TabIndex = 43
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.BackColor = System.Drawing.Color.Transparent
        Me.Label33.Location = New System.Drawing.Point(8, 31)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(50, 13)
        Me.Label33.TabIndex = 42
        Me.Label33.Text = "Compass"
        '
        'ChkShowHeader
        '
        Me.ChkShowHeader.AutoSize = True
        Me.ChkShowHeader.BackColor = System.Drawing.Color.Transparent
        Me.ChkShowHeader.Checked = True
        Me.ChkShowHeader.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkShowHeader.Location = New System.Drawing.Point(7, 7)
        Me.ChkShowHeader.Name = "ChkShowHeader"
        Me.ChkShowHeader.Size = New System.Drawing.Size(90, 17)
        Me.ChkShowHeader.TabIndex = 13
        Me.ChkShowHeader.Text = "Show Header"
        Me.ChkShowHeader.UseVisualStyleBackColor = False
        '
        'TabStripMain
        '
        Me.TabStripMain.AutoSize = False
        Me.TabStripMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.TabStripMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TabStripMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TabChart, Me.TabChartArea, Me.TabPlotArea, Me.TabHeader, Me.TabFooter, Me.TabLegend, Me.TabChartlabels, Me.TabVisualEffects})
        Me.TabStripMain.Location = New System.Drawing.Point(0, 0)
        Me.TabStripMain.Name = "TabStripMain"
        Me.TabStripMain.Padding = New System.Windows.Forms.Padding(60, 3, 30, 0)
        Me.TabStripMain.SelectedTab = Me.TabChartlabels
        Me.TabStripMain.ShowItemToolTips = False
        Me.TabStripMain.Size = New System.Drawing.Size(984, 24)
        Me.TabStripMain.TabIndex = 0
        Me.TabStripMain.TabOverlap = 0
        '
        'TabChart
        '
        Me.TabChart.AutoSize = False
        Me.TabChart.Checked = True
        Me.TabChart.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TabChart.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TabChart.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(154, Byte), Integer))
        Me.TabChart.Margin = New System.Windows.Forms.Padding(6, 1, 0, 2)
        Me.TabChart.Name = "TabChart"
        Me.TabChart.Size = New System.Drawing.Size(59, 23)
        Me.TabChart.TabStripPage = Me.TabStripPageChart
        Me.TabChart.Text = "Chart"
        '
        'TabChartArea
        '
        Me.TabChartArea.AutoSize = False
        Me.TabChartArea.Checked = True
        Me.TabChartArea.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TabChartArea.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TabChartArea.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(154, Byte), Integer))
        Me.TabChartArea.Margin = New System.Windows.Forms.Padding(6, 1, 0, 2)
        Me.TabChartArea.Name = "TabChartArea"
        Me.TabChartArea.Size = New System.Drawing.Size(88, 23)
        Me.TabChartArea.TabStripPage = Me.TabStripPageChartArea
        Me.TabChartArea.Text = "Chart Area"
        '
        'TabPlotArea
        '
        Me.TabPlotArea.AutoSize = False
        Me.TabPlotArea.Checked = True
        Me.TabPlotArea.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TabPlotArea.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TabPlotArea.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(154, Byte), Integer))
        Me.TabPlotArea.Margin = New System.Windows.Forms.Padding(6, 1, 0, 2)
        Me.TabPlotArea.Name = "TabPlotArea"
        Me.TabPlotArea.Size = New System.Drawing.Size(80, 23)
        Me.TabPlotArea.TabStripPage = Me.TabStripPagePlotArea
        Me.TabPlotArea.Text = "Plot Area"
        '
        'TabHeader
        '
        Me.TabHeader.AutoSize = False
        Me.TabHeader.Checked = True
        Me.TabHeader.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TabHeader.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TabHeader.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(154, Byte), Integer))
        Me.TabHeader.Margin = New System.Windows.Forms.Padding(6, 1, 0, 2)
        Me.TabHeader.Name = "TabHeader"
        Me.TabHeader.Size = New System.Drawing.Size(70, 23)
        Me.TabHeader.TabStripPage = Me.TabStripPageHeader
        Me.TabHeader.Text = "Header"
        '
        'TabFooter
        '
        Me.TabFooter.AutoSize = False
        Me.TabFooter.Checked = True
        Me.TabFooter.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TabFooter.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TabFooter.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(154, Byte), Integer))
        Me.TabFooter.Margin = New System.Windows.Forms.Padding(6, 1, 0, 2)
        Me.TabFooter.Name = "TabFooter"
        Me.TabFooter.Size = New System.Drawing.Size(65, 23)
        Me.TabFooter.TabStripPage = Me.TabStripPageFooter
        Me.TabFooter.Text = "Footer"
        '
        'TabLegend
        '
        Me.TabLegend.AutoSize = False
        Me.TabLegend.Checked = True
        Me.TabLegend.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TabLegend.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TabLegend.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(154, Byte), Integer))
        Me.TabLegend.Margin = New System.Windows.Forms.Padding(6, 1, 0, 2)
        Me.TabLegend.Name = "TabLegend"
        Me.TabLegend.Size = New System.Drawing.Size(70, 23)
        Me.TabLegend.TabStripPage = Me.TabStripPageLegend
        Me.TabLegend.Text = "Legend"
        '
        'TabChartlabels
        '
        Me.TabChartlabels.AutoSize = False
        Me.TabChartlabels.Checked = True
        Me.TabChartlabels.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TabChartlabels.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TabChartlabels.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(154, Byte), Integer))
        Me.TabChartlabels.Margin = New System.Windows.Forms.Padding(6, 1, 0, 2)
        Me.TabChartlabels.Name = "TabChartlabels"
        Me.TabChartlabels.Size = New System.Drawing.Size(93, 23)
        Me.TabChartlabels.TabStripPage = Me.TabStripPage1
        Me.TabChartlabels.Text = "Data Labels"
        '
        'TabVisualEffects
        '
        Me.TabVisualEffects.AutoSize = False
        Me.TabVisualEffects.Checked = True
        Me.TabVisualEffects.CheckState = System.Windows.Forms.CheckState.Checked
        Me.TabVisualEffects.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.TabVisualEffects.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(90, Byte), Integer), CType(CType(154, Byte), Integer))
        Me.TabVisualEffects.Margin = New System.Windows.Forms.Padding(6, 1, 0, 2)
        Me.TabVisualEffects.Name = "TabVisualEffects"
        Me.TabVisualEffects.Size = New System.Drawing.Size(101, 23)
        Me.TabVisualEffects.TabStripPage = Me.TabStripPageVisualEffects
        Me.TabVisualEffects.Text = "Visual Effects"
        '
        'DockContentGraph2DStyle
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(984, 200)
        Me.Controls.Add(Me.PanelTop)
        Me.DockAreas = CType(GarroTix.DockingManager.DockAreas.DockLeft Or GarroTix.DockingManager.DockAreas.DockRight Or GarroTix.DockingManager.DockAreas.DockTop Or GarroTix.DockingManager.DockAreas.DockBottom, GarroTix.DockingManager.DockAreas)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HideOnClose = True
        Me.Name = "DockContentGraph2DStyle"
        Me.ShowHint = GarroTix.DockingManager.DockState.DockBottom
        Me.TabText = "Graph2D Style"
        Me.Text = "Graph2D Style"
        Me.PanelTop.ResumeLayout(False)
        Me.TabPageSwitcher1.ResumeLayout(False)
        Me.TabStripPageChart.ResumeLayout(False)
        Me.TabPanel2.ResumeLayout(False)
        Me.PanelGraphSchema.ResumeLayout(False)
        Me.TabStripPageChartArea.ResumeLayout(False)
        Me.TabPanel1.ResumeLayout(False)
        Me.TabPanel1.PerformLayout()
        CType(Me.NUDAxisYRotation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPanel6.ResumeLayout(False)
        Me.TabPanel6.PerformLayout()
        CType(Me.NUDAxisXRotation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabStripPage1.ResumeLayout(False)
        Me.TabPanel3.ResumeLayout(False)
        Me.TabPanel3.PerformLayout()
        CType(Me.NUDDatalabels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabStripPageLegend.ResumeLayout(False)
        Me.TabPanelLegend.ResumeLayout(False)
        Me.TabPanelLegend.PerformLayout()
        Me.TabStripPageVisualEffects.ResumeLayout(False)
        Me.GBVELight.ResumeLayout(False)
        Me.GBVELight.PerformLayout()
        CType(Me.NUDLightSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDLightShift, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDLightScale, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDLightIntensity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDLightFocus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GBVEShadow.ResumeLayout(False)
        Me.GBVEShadow.PerformLayout()
        CType(Me.NUDShadowTransperancy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDShadowOffset, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GBVEEdge.ResumeLayout(False)
        CType(Me.NUDEdgeWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDEdgeRounding, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDEdgeAngle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GBVEColors.ResumeLayout(False)
        CType(Me.NUDColorsHueshift, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDColorsSaturation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDColorsBrightness, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPanel4.ResumeLayout(False)
        Me.TabPanel4.PerformLayout()
        Me.TabStripPagePlotArea.ResumeLayout(False)
        Me.TabPanelPiePlotArea.ResumeLayout(False)
        Me.TabPanelPiePlotArea.PerformLayout()
        CType(Me.NUDPieStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDPieOffset, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUDPieInnerRadius, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPanelStylePlotArea.ResumeLayout(False)
        Me.TabPanelStylePlotArea.PerformLayout()
        Me.TabPanelBarPlotArea.ResumeLayout(False)
        Me.TabPanelBarPlotArea.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.NUBBarClusterWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NUBBarClusterOverlap, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPanelFillStylePlotArea.ResumeLayout(False)
        Me.TabPanelFillStylePlotArea.PerformLayout()
        CType(Me.NUDFillStyleAlpha, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3DEffect.ResumeLayout(False)
        Me.Panel3DEffect.PerformLayout()
        CType(Me.ud3DRotation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud3DElevation, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ud3DDepth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabStripPageFooter.ResumeLayout(False)
        Me.TabPanel5.ResumeLayout(False)
        Me.TabPanel5.PerformLayout()
        Me.TabStripPageHeader.ResumeLayout(False)
        Me.TabPanel8.ResumeLayout(False)
        Me.TabPanel8.PerformLayout()
        Me.TabStripMain.ResumeLayout(False)
        Me.TabStripMain.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
