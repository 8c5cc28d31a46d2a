' The designer half of a ribbon form for distribution analysis. It declares the control fields:
' ribbon tools, a status bar with a progress bar, tab pages, smart panels, a range grid and a 3D
' chart. It also holds private state and column index constants for two grids. Dispose releases
' the designer component container before the base form cleans up. The DistributionMeasure
' property reads the picked measure from a menu's Tag, so it returns whatever other code has
' stored there.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Orion.DistributionAnalysis.BusinessObjects
Imports GarroTix.CP3.Expressions
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormDistributionAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is disposed only on an explicit Dispose call (disposing True) and only
            ' if the designer created one; on the finalizer path other managed objects are left
            ' alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Because this call sits in Finally, the base form's Dispose still runs when disposing
            ' the container throws, so the form's own resources are released either way.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses on this form bind to these controls' events; assigning a new
    ''' instance to one of these fields moves those handlers to the new control.
    ''' </summary>
    Friend WithEvents RTBParameter As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents RLParameters As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator3 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RMParameters As C1.Win.C1Ribbon.RibbonMenu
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
    Friend WithEvents SuperTabPage2 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents SuperTabPage3 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents SuperTabPage4 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents GBAvailableStyles As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Friend WithEvents CydalioCaptionBar1 As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Friend WithEvents ChartControl3D As C1.Win.C1Chart3D.C1Chart3D
    Friend WithEvents RTGParameters As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents RTBReferenceColor As C1.Win.C1Ribbon.RibbonToolBar
    Friend WithEvents RLReferenceColor As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator211 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RCPReferenceColor As C1.Win.C1Ribbon.RibbonColorPicker
    Friend WithEvents GridRange As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents RGOptions As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RBCheckAll As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RBUncheckAll As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator9 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RBRun As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SuperTabPage1 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents MainPanelGroup As GarroTix.Controls.SmartPanel.SmartPanelGrouper
    Friend WithEvents SPVTable As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SPVGraph As GarroTix.Controls.SmartPanel.SmartPanelViewer
    Friend WithEvents SPTable As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents CydalioCaptionBar2 As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Friend WithEvents SPGraph As GarroTix.Controls.SmartPanel.SmartPanel
    Friend WithEvents CydalioCaptionBar3 As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Friend WithEvents SuperTabPage5 As GarroTix.Controls.ControlBase.SuperTabPage
    Friend WithEvents RGRangeGraph As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RibbonToggleGroup11 As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents RTBGraph2DBarX As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBGraph2DLineX As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RTBGraph2DAreaX As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RGExport As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RBExportExcel As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SBPanelStatus As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator10 As C1.Win.C1Ribbon.RibbonSeparator

#Region "Private attributes"

    ''' <summary>
    ''' Until assigned, the source field is Nothing, the Booleans are False and the reference value
    ''' is zero.
    ''' </summary>
    Private mvarQueryTableSource As CubePlayerResultsTableSource
    Private mvarFirstPass As Boolean
    Private mvarPrepare As Boolean
    Private mvarReferenceValue As Double

    ''' <summary>
    ''' The measure picked in RMSelectedMeasure, or Nothing when none is picked.
    ''' </summary>
    Public ReadOnly Property DistributionMeasure() As DistributionMeasure
        Get
            ' The check compares exact runtime types. An empty Tag and a Tag holding a type
            ' derived from DistributionMeasure both yield Nothing. The DirectCast is reached only
            ' for an exact match, so it cannot fail.
            If RMSelectedMeasure.Tag Is Nothing OrElse RMSelectedMeasure.Tag.GetType IsNot GetType(DistributionMeasure) Then Return Nothing
            Return DirectCast(RMSelectedMeasure.Tag, DistributionMeasure)
        End Get
    End Property

#Region "Range grid definition"
    ''' <summary>
    ''' Zero-based column indexes of the range grid. The color column sits between the two bounds,
    ''' so a row reads number (0), low (1), color (2), high (3), cells (4). Grid code must address
    ''' columns through these constants so that any reordering stays consistent.
    ''' </summary>
    Private Const FIELD_NUMBER As Integer = 0
    Private Const FIELD_RANGE_LOW As Integer = 1
    Private Const FIELD_COLOR As Integer = 2
    Private Const FIELD_RANGE_HIGH As Integer = 3
    Private Const FIELD_CELLS As Integer = 4
    Private Const CP_RANGE_STYLE As String = "CPRangeStyle"
#End Region

#Region "Analysis grid definition"
    ''' <summary>
    ''' Zero-based column indexes of the analysis grid, six positions from subtotal at 0 to the set
    ''' percentage at 5. The value sits at 3, just before the two percentage columns.
    ''' </summary>
    Private Const FIELD_SUBTOTAL As Integer = 0
    Private Const FIELD_SEGMENT As Integer = 1
    Private Const FIELD_NAME As Integer = 2
    Private Const FIELD_VALUE As Integer = 3
    Private Const FIELD_PERCENTAGE_SERIES As Integer = 4
    Private Const FIELD_PERCENTAGE_SET As Integer = 5
#End Region

    'Mouse coordinates
    Private mvarFixedRowCount As Integer
    ''' <summary>
    ''' These counts and the mouse row and column are plain integers that start at zero until code
    ''' records grid or chart positions in them.
    ''' </summary>
    Private mvarFixedColumnCount As Integer
    Private mvarRowCount As Integer
    Private mvarColumnCount As Integer
    Private mvarChart3DTooltips As GarroTix.Common.Tooltips
    Private mvarMouseRow As Integer
    Private mvarMouseCol As Integer

    ''' <summary>
    ''' Starts False; because it is a field rather than a local, its value persists between calls on
    ''' the same form.
    ''' </summary>
    Private mvarIsPreparingRangeGrid As Boolean

    ''' <summary>
    ''' Starts as Nothing, so code reading it must allow for no earlier Excel location having been
    ''' stored.
    ''' </summary>
    Private LastExcelLocationToSave As String

#End Region

End Class

End Namespace
