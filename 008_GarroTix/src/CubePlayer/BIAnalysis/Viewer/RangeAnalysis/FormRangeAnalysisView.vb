' Declares the ribbon controls, state fields and column-index constants of a range analysis form,
' and releases the designer's component container when the form is disposed. Only Dispose runs
' code in this part of the class; every other member here is a declaration.
Imports C1.Win.C1FlexGrid
Imports GarroTix.CubePlayer.ControlsImplementations


Imports GarroTix.Common.ColorVariables

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports System.ComponentModel


#Region "RangeAnalysis"

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormRangeAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents RBUncheckAll As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents SBPanelStatus As C1.Win.C1Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator12 As C1.Win.C1Ribbon.RibbonSeparator
    Friend WithEvents RGExport As C1.Win.C1Ribbon.RibbonGroup
    Friend WithEvents RBExportExcel As C1.Win.C1Ribbon.RibbonButton
    Friend WithEvents RBRangeSettings As C1.Win.C1Ribbon.RibbonMenu
    Friend WithEvents RibbonToggleGroup1 As C1.Win.C1Ribbon.RibbonToggleGroup
    Friend WithEvents RBRangeSettings1 As C1.Win.C1Ribbon.RibbonToggleButton
    Friend WithEvents RBRangeSettings2 As C1.Win.C1Ribbon.RibbonToggleButton

#Region "Variables"
    ' Variables of state 
    Private mvarQueryTableSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource
    Private mvarQueryStaticTableSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource

    Private mvarFirstPass As Boolean
    Private mvarPrepare As Boolean
    Private mvarFixedRowCount As Integer
    Private mvarFixedColumnCount As Integer
    Private mvarRowCount As Integer
    Private mvarColumnCount As Integer

    ''' <summary>
    ''' Fixed column positions 0 to 4, named for the fields of a range row: number, low bound,
    ''' colour, high bound and cells.
    ''' </summary>
    Private Const FIELD_NUMBER As Integer = 0
    Private Const FIELD_RANGE_LOW As Integer = 1
    Private Const FIELD_COLOR As Integer = 2
    Private Const FIELD_RANGE_HIGH As Integer = 3
    Private Const FIELD_CELLS As Integer = 4

    Private Const CP_RANGE_STYLE As String = "CPRangeStyle"


    Private mvarRangeMeasures As RangeMeasures
    Private mvarRangeRows As RangeRows
    Private mvarReferenceValue As Double

    ''' <summary>
    ''' These positions reuse the values 1 to 4 of the range constants above, so a bare index does
    ''' not tell which of the two layouts it belongs to.
    ''' </summary>
    Private Const FIELD_X_AXIS As Integer = 1
    Private Const FIELD_VALUE As Integer = 2
    Private Const FIELD_PERCENTAGE As Integer = 3
    Private Const FIELD_CUMULATIVE As Integer = 4

    Private mvarChart3DTooltips As GarroTix.Common.Tooltips

    Public IsItFirstRun As Boolean

    Private mvarIsPreparingRangeGrid As Boolean

    Private mvarSortMode As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum

    Private LastExcelLocationToSave As String ' Mantains the last path in which the user exported a file

#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally guarantees the base form is disposed even if releasing the components
        ' throws.
        Try
            ' Components are released only on an explicit Dispose call, where disposing is True;
            ' from the finalizer path they are left alone. The Nothing check covers a form for
            ' which the designer created no container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
End Namespace
#End Region
