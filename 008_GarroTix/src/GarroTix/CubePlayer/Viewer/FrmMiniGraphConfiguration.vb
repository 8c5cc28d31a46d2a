' Declares the designer-managed half of a C1 ribbon form that configures mini graphs. It holds the
' Dispose override, the container for non-visual components, one WithEvents field per control and
' a set of private fields for form-level state. The controls are declared Friend WithEvents so
' that handlers in the class can attach to them with Handles clauses. The private fields hold a
' FormMain reference, an IMiniGraphConfiguration, a graph renderer, two table sources and measure
' bounds. All of them persist for the lifetime of one form instance and are shared by every method
' of the class.
Imports GarroTix.MiniGraph
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace GarroTix.CubePlayer.Viewer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmMiniGraphConfiguration
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes MyBase.Dispose run even when disposing the component container
        ' throws, so the form's window handle and child controls are still released.
        Try
            ' disposing is False when the call comes from the finalizer, and then managed objects
            ' must not be touched. components can also be Nothing when no container was created,
            ' so both conditions are checked before calling it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base call receives the same disposing flag, so it also skips managed cleanup on
            ' the finalizer path.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control field is Friend WithEvents, so code anywhere in the assembly can reach the
    ''' controls directly. Whenever a field is reassigned, handlers declared with Handles detach
    ''' from the old instance and attach to the new one, and assigning Nothing unhooks them.
    ''' </summary>
    Friend WithEvents LabelMGType As System.Windows.Forms.Label
    Friend WithEvents btnSettings As System.Windows.Forms.Button
    Friend WithEvents btnSchema As System.Windows.Forms.Button
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents chkMaxY As System.Windows.Forms.CheckBox
    Friend WithEvents cmbType As System.Windows.Forms.ComboBox
    Friend WithEvents chkMergeRows As System.Windows.Forms.CheckBox
    Friend WithEvents chkMergeColumns As System.Windows.Forms.CheckBox
    Friend WithEvents chkInverted As System.Windows.Forms.CheckBox
    Friend WithEvents chkStacked As System.Windows.Forms.CheckBox
    Friend WithEvents chkGrayscale As System.Windows.Forms.CheckBox
    Friend WithEvents chkExceptions As System.Windows.Forms.CheckBox
    Friend WithEvents chkRedish As System.Windows.Forms.CheckBox
    Friend WithEvents picPreview As System.Windows.Forms.PictureBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chkSpread As System.Windows.Forms.CheckBox
    Friend WithEvents LabelWidth As System.Windows.Forms.Label
    Friend WithEvents numWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkWidthAuto As System.Windows.Forms.CheckBox
    Friend WithEvents chkMinMaxDots As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkPolynom As System.Windows.Forms.CheckBox
    Friend WithEvents chkFourier As System.Windows.Forms.CheckBox
    Friend WithEvents chkPower As System.Windows.Forms.CheckBox
    Friend WithEvents chkLogarithmic As System.Windows.Forms.CheckBox
    Friend WithEvents chkExponent As System.Windows.Forms.CheckBox
    Friend WithEvents chkMovingAverage As System.Windows.Forms.CheckBox
    Friend WithEvents chkAverage As System.Windows.Forms.CheckBox
    Friend WithEvents chkMaximum As System.Windows.Forms.CheckBox
    Friend WithEvents chkMinimum As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    ''' <summary>
    ''' Unlike the fields around it, this ImageList is a component rather than a control, so it does
    ''' not appear in the form's Controls collection.
    ''' </summary>
    Friend WithEvents ImageList16Olap As System.Windows.Forms.ImageList
    Friend WithEvents chkHightAuto As System.Windows.Forms.CheckBox
    Friend WithEvents NumenumHight As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelHight As System.Windows.Forms.Label
    Friend WithEvents numHight As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelForecast As System.Windows.Forms.Label
    Friend WithEvents NumForecast As System.Windows.Forms.NumericUpDown
    Friend WithEvents ComboAverageColor As System.Windows.Forms.ComboBox
    Friend WithEvents ComboMaksimumColor As System.Windows.Forms.ComboBox
    Friend WithEvents ComboMinimumColor As System.Windows.Forms.ComboBox
    Friend WithEvents ComboTrendColor As System.Windows.Forms.ComboBox
    Friend WithEvents chKLegend As System.Windows.Forms.CheckBox
    Friend WithEvents chkXaxis As System.Windows.Forms.CheckBox
    Friend WithEvents chkYaxis As System.Windows.Forms.CheckBox
    Friend WithEvents chkOutline As System.Windows.Forms.CheckBox
    Friend WithEvents ComboSingleSerieColor As System.Windows.Forms.ComboBox
    Friend WithEvents NumOverlap As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelOverlap As System.Windows.Forms.Label
    Friend WithEvents LabelBarSize As System.Windows.Forms.Label
    Friend WithEvents NumBarSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents ChkSingleSerieColor As System.Windows.Forms.CheckBox
    Friend WithEvents LabelSingleSeriesColor As System.Windows.Forms.Label
    Friend WithEvents LabelMinimumColor As System.Windows.Forms.Label
    Friend WithEvents LabelForecastColor As System.Windows.Forms.Label
    Friend WithEvents LabelAverageColor As System.Windows.Forms.Label
    Friend WithEvents LabelMaximumColor As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents NumBarWidthPixel As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents ChkYnumbers As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents NumFontSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelFontSize As System.Windows.Forms.Label
    Friend WithEvents ChkBackground As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ChkDataBarNumericNKM As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents NumLegendWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label_Legend_Width As System.Windows.Forms.Label
    Friend WithEvents Label_Legend_Font_Size As System.Windows.Forms.Label
    Friend WithEvents NumLegendFontSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumFontSizeX As System.Windows.Forms.NumericUpDown
    Friend WithEvents ChkXLabels As System.Windows.Forms.CheckBox
    Friend WithEvents NumXrotation As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelRotation As System.Windows.Forms.Label
    Friend WithEvents NumYrotation As System.Windows.Forms.NumericUpDown
    Friend WithEvents ChkSrafure As System.Windows.Forms.CheckBox
    Friend WithEvents ChkSrafure1 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkSrafure3 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkSrafure2 As System.Windows.Forms.CheckBox
    Friend WithEvents ChkPinRelativeSize As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents LblGraphType As System.Windows.Forms.Label
    Friend WithEvents ChkMMValues As System.Windows.Forms.CheckBox
    Friend WithEvents ChkFirstLast As System.Windows.Forms.CheckBox
    Friend WithEvents ChkAvg As System.Windows.Forms.CheckBox
    Friend WithEvents LablFontSizeNumerSize As System.Windows.Forms.Label
    Friend WithEvents numFontSizeNumbersValues As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents ChkNumericValuesShortFormat As System.Windows.Forms.CheckBox
    Friend WithEvents ChkNMKNoDecimal As System.Windows.Forms.CheckBox
    Friend WithEvents btnConfigurationSave As System.Windows.Forms.Button
    Friend WithEvents btnConfigurationLoad As System.Windows.Forms.Button
    Friend WithEvents ButtonAddDefaultMGforMeasure As System.Windows.Forms.Button
    Friend WithEvents ButtonRemoveMGforMeasure As System.Windows.Forms.Button
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents CheckBoxDataBarPercentAndValue As System.Windows.Forms.CheckBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents LabelNumeric As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxNumeric_First As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxNumeric_Sum As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxNumeric_Last As System.Windows.Forms.CheckBox
    Friend WithEvents LabelDataBar As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents LabelPin As System.Windows.Forms.Label

    ''' <summary>
    ''' Holds a direct reference to a FormMain instance for as long as this form lives. It is
    ''' Nothing until assigned, so any use before assignment throws NullReferenceException.
    ''' </summary>
    Private MainFrm As FormMain
    ''' <summary>
    ''' Typed by the IMiniGraphConfiguration interface, so any implementation can be stored here. It
    ''' is written fully qualified even though GarroTix.MiniGraph is imported at the top, and either
    ''' form resolves to the same type.
    ''' </summary>
    Private cfg_orig As GarroTix.MiniGraph.IMiniGraphConfiguration

    ''' <summary>
    ''' Starts as Nothing, not as an empty string, until something assigns it.
    ''' </summary>
    Private MeasureFormat As String
    ''' <summary>
    ''' MeasureMax and MeasureMin both default to 0.0. Until they are assigned, the range they
    ''' describe is the single point 0 to 0, and any span computed as MeasureMax minus MeasureMin is
    ''' zero.
    ''' </summary>
    Private MeasureMax As Double
    Private MeasureMin As Double
    ''' <summary>
    ''' Like every Boolean field here, starts False on each new instance and is not shared between
    ''' instances because it is not Shared.
    ''' </summary>
    Private bFirstPass As Boolean
    ''' <summary>
    ''' This field and bMColsPrevious start False, and they are separate from the current Checked
    ''' state of any control.
    ''' </summary>
    Private bMRowsPrevious As Boolean
    Private bMColsPrevious As Boolean
    ''' <summary>
    ''' Typed by the IGraphRenderer interface, so the form relies only on that contract and not on a
    ''' concrete renderer class. It is Nothing until assigned.
    ''' </summary>
    Private sampleRenderer As IGraphRenderer
    ''' <summary>
    ''' Two distinct table source types are kept side by side in this field and in tblstatic. Both
    ''' start as Nothing, so code reading either one must allow for it being unset, or for only one
    ''' of the two being set.
    ''' </summary>
    Private tbl As CubePlayerResultsTableSource
    Private tblstatic As CubePlayerStaticReportTableSource

    ''' <summary>
    ''' Both flags start False. Their names are kept exactly as they stand, so a rename must update
    ''' every reference in the class.
    ''' </summary>
    Private bMG_IsIt_MG_Default As Boolean
    Private bMGDefaultsSettings_Chganged As Boolean
End Class
End Namespace
