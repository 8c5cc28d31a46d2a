Option Explicit On

Imports GarroTix.CubePlayer.SimpleAnalysis

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class StaticFormABCAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally order matters here: the component container is disposed first, then the
        ' base form.
        Try
            ' Managed components are released only when disposing is True, because on the
            ' finalizer path they may already have been finalized. The container stays Nothing
            ' when the designer added no components that need it.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Calling the base Dispose in Finally means the form's own resources are still
            ' released even when disposing the component container throws.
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
    ''' <summary>
    ''' The Global prefix makes C1 resolve from the root namespace. The other C1 declarations rely
    ''' on no nested namespace called C1 being reachable from this namespace.
    ''' </summary>
    Friend WithEvents RGExport As Global.C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RBExportExcel As Global.C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SBPanelStatus As Global.C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator1 As Global.C1.Win.C1Ribbon.RibbonSeparator

    'Query table source (ResultsViewControlSource)
    Private mvarQueryTableSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource
    'Static query table source
    Private mvarQueryStaticTableSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource
    'Indicates if it is the first pass when loading trend analysis
    Private mvarFirstPass As Boolean
    ''' <summary>
    ''' Like mvarFirstPass, this starts as False until it is set.
    ''' </summary>
    Private mvarPrepare As Boolean

    'Constant
    Private Const FIELD_NUMBER As Integer = 0
    ''' <summary>
    ''' The field constants run 0 to 4 with no gaps. Any value added after FIELD_CUMULATIVE must not
    ''' reuse one of these numbers.
    ''' </summary>
    Private Const FIELD_X_AXIS As Integer = 1
    Private Const FIELD_VALUE As Integer = 2
    Private Const FIELD_PERCENTAGE As Integer = 3
    Private Const FIELD_CUMULATIVE As Integer = 4


    'Indicates the fixed rows number for the report
    Private mvarFixedRowCount As Integer
    'Indicates the fixed columns number for the report
    Private mvarFixedColumnCount As Integer
    'Indicates the rows number for the report
    Private mvarRowCount As Integer
    'Indicates the columns number for the report
    Private mvarColumnCount As Integer


    ''' <summary>
    ''' Because these are WithEvents, assigning a new instance moves any Handles-bound handlers from
    ''' the old object to the new one. Setting the field to Nothing unhooks them.
    ''' </summary>
    Private WithEvents StaticSimulationSource As StaticSimulationSource
    Private WithEvents StaticABCAnalysisTableSource As StaticABCAnalysisTableSource
    Private WithEvents StaticABCAnalysisTableExpectedSource As StaticABCAnalysisTableExpectedSource
    Private WithEvents StaticABCAnalysisTableFoundSource As StaticABCAnalysisTableFoundSource
    Private WithEvents StaticABCAnalysisGraph2DSourceSegments As StaticABCAnalysisGraph2DSourceSegments
    Private WithEvents StaticABCAnalysisGraph2DSourceSegmentsExpected As StaticABCAnalysisGraph2DSourceSegmentsExpected
    Private WithEvents StaticABCAnalysisGraph2DSourceSegmentsFound As StaticABCAnalysisGraph2DSourceSegmentsFound

    ''' <summary>
    ''' Both values start at 0 until something assigns them.
    ''' </summary>
    Private mvarGraph3DMouseRow As Integer
    Private mvarGraph3DMouseColumn As Integer


    ' ANALYSIS MEASURES
    Private mvarABCAnalysisMeasures As StaticABCAnalysisMeasures
    ''' <summary>
    ''' At class level Dim declares a Private field, the same access as the mvar fields above it.
    ''' </summary>
    Dim mvarChart3DTooltips As GarroTix.Common.Tooltips
End Class
End Namespace
