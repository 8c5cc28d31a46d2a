' Designer half of a ribbon form that sets up disposal of its component container and declares the
' controls, chart and table sources, constants and state fields that the rest of the form's code
' works with.
Imports CubePlayer.BIAnalysis.Viewer
Imports CubePlayer.BIAnalysis.Viewer.Segmentations.Cubes
Imports GarroTix.Common.Tooltips
Imports C1.Win.C1Chart3D
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Common.Definitions.Tools
Imports GarroTix.Common.Definitions
Imports C1.Win.C1Excel
Imports GarroTix.Controls

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormABCAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base form is disposed even if disposing the components
        ' throws.
        Try
            ' Components are only released on an explicit Dispose, not from the finalizer, and
            ' nothing happens if the container was never created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TextBoxMinimumBackColorHeader As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxMinimumFontHeader As System.Windows.Forms.TextBox
    Friend WithEvents LabelMinForeColor As System.Windows.Forms.Label
    Friend WithEvents LabelMinBackColor As System.Windows.Forms.Label
    Friend WithEvents LabelMinFont As System.Windows.Forms.Label
    Friend WithEvents CydalioCaptionBar2 As GarroTix.Controls.ControlBase.CydalioCaptionBar
    Friend WithEvents RGExport As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RBExportExcel As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SBPanelStatus As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator1 As C1.Win.C1Ribbon.RibbonSeparator

    Private mvarQueryTableSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource
    Private mvarFirstPass As Boolean
    Private mvarPrepare As Boolean
    ''' <summary>
    ''' The field indices run from 0 to 4 without gaps, so a row that holds all five fields needs
    ''' five columns.
    ''' </summary>
    Const FIELD_NUMBER As Integer = 0
    Const FIELD_X_AXIS As Integer = 1
    Const FIELD_VALUE As Integer = 2
    Const FIELD_PERCENTAGE As Integer = 3
    Const FIELD_CUMULATIVE As Integer = 4

    Private mvarFixedRowCount As Integer
    Private mvarFixedColumnCount As Integer
    Private mvarRowCount As Integer
    Private mvarColumnCount As Integer


    ''' <summary>
    ''' Declaring the sources WithEvents lets Handles clauses attach to them, and assigning a new
    ''' instance moves those handlers to it automatically.
    ''' </summary>
    Friend WithEvents SimulationSource As SimulationSource
    Friend WithEvents ABCAnalysisTableSource As ABCAnalysisTableSource
    Friend WithEvents ABCAnalysisTableExpectedSource As ABCAnalysisTableExpectedSource
    Friend WithEvents ABCAnalysisTableFoundSource As ABCAnalysisTableFoundSource

    Friend WithEvents ABCAnalysisGraph2DSourceSegments As ABCAnalysisGraph2DSourceSegments
    Friend WithEvents ABCAnalysisGraph2DSourceSegmentsExpected As ABCAnalysisGraph2DSourceSegmentsExpected
    Friend WithEvents ABCAnalysisGraph2DSourceSegmentsFound As ABCAnalysisGraph2DSourceSegmentsFound

    Private mvarGraph3DMouseRow As Integer
    Private mvarGraph3DMouseColumn As Integer
    Private mvarABCAnalysisMeasures As ABCAnalysisMeasures
    Private mvarChart3DTooltips As GarroTix.Common.Tooltips

    ''' <summary>
    ''' This holds Nothing until the form first assigns it, so code that reads it must handle a
    ''' missing location.
    ''' </summary>
    Private LastExcelLocationToSave As String

End Class
End Namespace
