Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DockContentGraph2DStyle
    Inherits GarroTix.DockingManager.DockContent

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PanelTop As Panel
    Friend WithEvents TabPageSwitcher1 As CubesPlayer.RibbonStyle.TabPageSwitcher
    Friend WithEvents TabStripMain As CubesPlayer.RibbonStyle.TabStrip
    Friend WithEvents TabStripPageChartArea As CubesPlayer.RibbonStyle.TabStripPage
    Friend WithEvents TabChartArea As CubesPlayer.RibbonStyle.Tab
    Friend WithEvents TabStripPagePlotArea As CubesPlayer.RibbonStyle.TabStripPage
    Friend WithEvents TabPlotArea As CubesPlayer.RibbonStyle.Tab
    Friend WithEvents TabStripPageLegend As CubesPlayer.RibbonStyle.TabStripPage
    Friend WithEvents TabStripPageFooter As CubesPlayer.RibbonStyle.TabStripPage
    Friend WithEvents TabStripPageHeader As CubesPlayer.RibbonStyle.TabStripPage
    Friend WithEvents TabHeader As CubesPlayer.RibbonStyle.Tab
    Friend WithEvents TabFooter As CubesPlayer.RibbonStyle.Tab
    Friend WithEvents TabLegend As CubesPlayer.RibbonStyle.Tab
    Friend WithEvents TabPanelLegend As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents CboLegendOrientation As System.Windows.Forms.ComboBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents CboLegendCompass As System.Windows.Forms.ComboBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents ChkShowLegend As System.Windows.Forms.CheckBox
    Friend WithEvents Panel3DEffect As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents ud3DRotation As System.Windows.Forms.NumericUpDown
    Friend WithEvents ud3DElevation As System.Windows.Forms.NumericUpDown
    Friend WithEvents ud3DDepth As System.Windows.Forms.NumericUpDown
    Friend WithEvents cbo3DShading As System.Windows.Forms.ComboBox
    Friend WithEvents LabelShading As System.Windows.Forms.Label
    Friend WithEvents LabelRotation As System.Windows.Forms.Label
    Friend WithEvents LabelElevation As System.Windows.Forms.Label
    Friend WithEvents LabelDepth As System.Windows.Forms.Label
    Friend WithEvents Chk3DShow As System.Windows.Forms.CheckBox
    Friend WithEvents TabPanelFillStylePlotArea As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents NUDFillStyleAlpha As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents TabPanelBarPlotArea As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents NUBBarClusterWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents NUBBarClusterOverlap As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CboBarAppearance As System.Windows.Forms.ComboBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents ChkBarMultirow As System.Windows.Forms.CheckBox
    Friend WithEvents TabStripPageVisualEffects As CubesPlayer.RibbonStyle.TabStripPage
    Friend WithEvents TabVisualEffects As CubesPlayer.RibbonStyle.Tab
    Friend WithEvents TabPanel4 As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents GBVEColors As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents GBVEShadow As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents GBVEEdge As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents GBVELight As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents ChkEnableVisualEffects As System.Windows.Forms.CheckBox
    Friend WithEvents NUDColorsHueshift As System.Windows.Forms.NumericUpDown
    Friend WithEvents NUDColorsSaturation As System.Windows.Forms.NumericUpDown
    Friend WithEvents NUDColorsBrightness As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents NUDEdgeWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents NUDEdgeRounding As System.Windows.Forms.NumericUpDown
    Friend WithEvents NUDEdgeAngle As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents ChkShadowSoft As System.Windows.Forms.CheckBox
    Friend WithEvents NUDShadowTransperancy As System.Windows.Forms.NumericUpDown
    Friend WithEvents NUDShadowOffset As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents NUDLightShift As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents NUDLightScale As System.Windows.Forms.NumericUpDown
    Friend WithEvents NUDLightIntensity As System.Windows.Forms.NumericUpDown
    Friend WithEvents NUDLightFocus As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents CboVELightShape As System.Windows.Forms.ComboBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents CboVELightGradient As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents NUDLightSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents DialogSelectFont As System.Windows.Forms.FontDialog
    Friend WithEvents DialogSelectColor As System.Windows.Forms.ColorDialog
    Friend WithEvents TabPanel8 As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents CboHeaderCompass As System.Windows.Forms.ComboBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents ChkShowHeader As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxHeader As System.Windows.Forms.TextBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents TabStripPageChart As CubesPlayer.RibbonStyle.TabStripPage
    Friend WithEvents TabChart As CubesPlayer.RibbonStyle.Tab
    Friend WithEvents TabPanelStyleChart As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextGraph2DStyle
    Friend WithEvents TabPanelStyleChartArea As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextGraph2DStyle
    Friend WithEvents TabPanelStyleHeader As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextGraph2DStyle
    Friend WithEvents TabPanelStyleLegend As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextGraph2DStyle
    Friend WithEvents TabPanelStylePlotArea As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents CboHatch As System.Windows.Forms.ComboBox
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents ButtonLegendForeColor As System.Windows.Forms.Button
    Friend WithEvents TBForecolor As System.Windows.Forms.TextBox
    Friend WithEvents LabelForeColor As System.Windows.Forms.Label
    Friend WithEvents CboGradient As System.Windows.Forms.ComboBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents ButtonLegendBackColor2 As System.Windows.Forms.Button
    Friend WithEvents ButtonLegendBackcolor1 As System.Windows.Forms.Button
    Friend WithEvents TBBackColor2 As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents TBBackColor1 As System.Windows.Forms.TextBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents TabPanelPiePlotArea As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents NUDPieInnerRadius As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents NUDPieOffset As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents NUDPieStart As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents TabPanel5 As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents TextBoxFooter As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CboFooterCompass As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ChkShowFooter As System.Windows.Forms.CheckBox
    Friend WithEvents TabPanelStyleFooter As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextGraph2DStyle
    Friend WithEvents PanelGraphSchema As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents ButtonImportMaster As System.Windows.Forms.Button
    Friend WithEvents ButtonImportLocal As System.Windows.Forms.Button
    Friend WithEvents ButtonLoad As System.Windows.Forms.Button
    Friend WithEvents TabPanel6 As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents NUDAxisXRotation As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents CboAxisXCompass As System.Windows.Forms.ComboBox
    Friend WithEvents ChkGridLinesAxisXMinor As System.Windows.Forms.CheckBox
    Friend WithEvents ChkGridLinesAxisXMajor As System.Windows.Forms.CheckBox
    Friend WithEvents ChkAxisXReversed As System.Windows.Forms.CheckBox
    Friend WithEvents ChkAxisXVisible As System.Windows.Forms.CheckBox
    Friend WithEvents ChkAxisXScrollBar As System.Windows.Forms.CheckBox
    Friend WithEvents ChkLegendReversed As System.Windows.Forms.CheckBox
    Friend WithEvents ChkBarIs100Percent As System.Windows.Forms.CheckBox
    Friend WithEvents lblCompassAxisX As System.Windows.Forms.Label
    Friend WithEvents TabPanel1 As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents ChkAxisYScrollBar As System.Windows.Forms.CheckBox
    Friend WithEvents ChkAxisYVisible As System.Windows.Forms.CheckBox
    Friend WithEvents ChkAxisYReversed As System.Windows.Forms.CheckBox
    Friend WithEvents ChkGridLinesAxisYMinor As System.Windows.Forms.CheckBox
    Friend WithEvents ChkGridLinesAxisYMajor As System.Windows.Forms.CheckBox
    Friend WithEvents CboAxisYCompass As System.Windows.Forms.ComboBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents NUDAxisYRotation As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents ChkPlotAreaBoxed As System.Windows.Forms.CheckBox
    Friend WithEvents TabPanel2 As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents ButtonImportMasterSetting As System.Windows.Forms.Button
    Friend WithEvents ButtonImportLocalSetting As System.Windows.Forms.Button
    Friend WithEvents ButtonLoadSettings As System.Windows.Forms.Button
    Friend WithEvents ButtonSaveSetting As System.Windows.Forms.Button
    Friend WithEvents ButtonResetSetting As System.Windows.Forms.Button
    Friend WithEvents TabStripPage1 As CubesPlayer.RibbonStyle.TabStripPage
    Friend WithEvents TabChartlabels As CubesPlayer.RibbonStyle.Tab
    Friend WithEvents TabPanel3 As CubesPlayer.RibbonStyle.TabPanel
    Friend WithEvents ChkDataLabelConnected As System.Windows.Forms.CheckBox
    Friend WithEvents CboDataLabelCompass As System.Windows.Forms.ComboBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents ChkShowDataLabels As System.Windows.Forms.CheckBox
    Friend WithEvents TabPanelStyleDataLabel As GarroTix.Controls.MSOlap80.InteropAdomd.QueryContextGraph2DStyle
    Friend WithEvents NUDDatalabels As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label36 As System.Windows.Forms.Label

    Private mvarFirstPass As Boolean
    Private mvarIQueryGraph2DStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle

End Class
End Namespace
