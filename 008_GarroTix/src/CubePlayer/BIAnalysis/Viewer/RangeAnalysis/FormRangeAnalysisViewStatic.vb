' Holds the form's state for a static range-analysis view: query table sources, grid dimensions,
' column indexes for range rows and chart values, per-measure and per-row range data, chart
' tooltips and the sort mode.
Imports GarroTix.Common
Imports GarroTix.CP3.Expressions
Imports GarroTix.Utility
Imports GarroTix.CubePlayer
Imports GarroTix.CubePlayer.Common
Imports GarroTix.CubePlayer.Repository
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.CP3.Expressions.Enumerations
Imports GarroTix.OrionClient.ReportViewer
Imports GarroTix.CubePlayer.Analysis
Imports GarroTix.CubePlayer.ABCAnalysis
Imports GarroTix.CP3.ReportingServices

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
Partial Class FormRangeAnalysisViewStatic
    ''' <summary>
    ''' Two separate table sources are kept, one for live query results and one for the static
    ''' report, so neither replaces the other.
    ''' </summary>
    Private mvarQueryTableSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource
    Private mvarQueryStaticTableSource As GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerStaticReportTableSource
    Private mvarFirstPass As Boolean
    Private mvarPrepare As Boolean
    Private mvarFixedRowCount As Integer
    Private mvarFixedColumnCount As Integer
    Private mvarRowCount As Integer
    Private mvarColumnCount As Integer

    ''' <summary>
    ''' Column order for a range row runs 0 to 4: number, low bound, color, high bound, cells, so
    ''' the color column sits between the two bounds.
    ''' </summary>
    Private Const FIELD_NUMBER As Integer = 0
    Private Const FIELD_RANGE_LOW As Integer = 1
    Private Const FIELD_COLOR As Integer = 2
    Private Const FIELD_RANGE_HIGH As Integer = 3
    Private Const FIELD_CELLS As Integer = 4

    Private Const CP_RANGE_STYLE As String = "CPRangeStyle"
    Private mvarRangeMeasuresStatic As RangeMeasuresStatic 'Stores all the per-measures range data
    Private mvarRangeRowsStatic As RangeRowsStatic 'Stores all the per-rows range data

    Private mvarReferenceValue As Double
    ''' <summary>
    ''' These indexes reuse values 1 to 4 from the range columns above but are separate constants,
    ''' so changing one set leaves the other unchanged.
    ''' </summary>
    Private Const FIELD_X_AXIS As Integer = 1
    Private Const FIELD_VALUE As Integer = 2
    Private Const FIELD_PERCENTAGE As Integer = 3
    Private Const FIELD_CUMULATIVE As Integer = 4
    Private mvarChart3DTooltips As GarroTix.Common.Tooltips
    Public IsItFirstRun As Boolean
    Private mvarIsPreparingRangeGrid As Boolean
    Private mvarSortMode As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortModeEnum

End Class
End Namespace
