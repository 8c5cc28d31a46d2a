' Holds the fields, constructor and display-mode properties of a results table that derives from
' CubePlayerStaticReportBaseSource and draws query results in the GridQueryResults flex grid. The
' constructor attaches a mini-graph engine to that grid, wipes its data and styles, and ends by
' applying the table style. Assigning a new ResultsMode sends the mode to QueryStaticResult, which
' switches the grid, and records it in IQueryTableStyle, with a property-change notification
' before and after that work. Recalculate lets the base class run first and then fits the grid to
' mvarPanelRect.
Imports GarroTix.Controls.MSOlap80.InteropAdomd.AssociationRuleControl

Imports C1.Win.C1Chart
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.InteropAdomd.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports System.ComponentModel
Imports C1.Win.C1Chart3D

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportTableSource

	Inherits CubePlayerStaticReportBaseSource

    ''' <summary>
    ''' Because these fields are declared WithEvents, handlers bound to them through Handles clauses
    ''' move to a new menu item whenever a field is reassigned.
    ''' </summary>
    Protected WithEvents menuTableResultsDisplayDifference As ToolStripMenuItem
    Protected WithEvents menuTableResultsDisplayAverage As ToolStripMenuItem
    Protected WithEvents menuTableResultsDisplayRank As ToolStripMenuItem
    Protected WithEvents menuTableDefineExceptions As ToolStripMenuItem
    Protected WithEvents menuTableResultsDisplayDissapation As ToolStripMenuItem
    Protected WithEvents menuTableResultsSubTotals As ToolStripMenuItem
    Protected WithEvents menuSort As ToolStripMenuItem

    Protected WithEvents menuSortAsc As ToolStripMenuItem
    Protected WithEvents menuSortDesc As ToolStripMenuItem
    Protected WithEvents menuFilter As ToolStripMenuItem
    Protected WithEvents menuIsolate As ToolStripMenuItem

#Region "Dekleracija variabli"
    Private bIsMaster As Boolean = False

    ''' <summary>
    ''' MeasureMap starts as an empty dictionary rather than Nothing, so callers can read or add to
    ''' it at once. MeasuresRow starts at -1, which lies outside any grid row index.
    ''' </summary>
    Public MeasureMap As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))
    Public MeasuresRow As Integer = -1

    Private myDrillOnRows As Boolean = False
	Private myDrillOnColumns As Boolean = False
	Private CellForeColor As Color = Color.Black
	Private CellBackColor As Color = Color.White

	''' <summary>
	''' The mouse row and column start at -1, which matches no grid cell.
	''' </summary>
	Private mvarMouseRow As Integer = -1
	Private mvarMouseCol As Integer = -1
	Private mvarPerFormsort As Boolean = True			 'Private Declarations for Sort On Form Basis
	Private MeasureFound As Boolean = False
	Public bRestrictionsFirstPass As Boolean = False
	''' <summary>
	''' Both zoom factors start at 1, so the current and previous zoom are equal until one of them
	''' changes.
	''' </summary>
	Private mvarZoomActual As Single = 1
	Private mvarZoomPrevious As Single = 1
	Private mvarIsGridFiltered As Boolean = False

	'***Column Resize
	Private _colResize As Integer = -1
	''' <summary>
	''' _colResize starts at -1, outside any column index, and _startX starts at 0.
	''' </summary>
	Private _startX As Integer = 0


#End Region

#Region "Contructors"

	''' <summary>
	''' Class constructor
	''' </summary>
	''' <remarks></remarks>
	Sub New()
		InitializeComponent()

		'define Mini graphs
		varMiniGraph = New GarroTix.MiniGraph.MiniGraphEngine(GridQueryControl)

		'Clear grid for use
		GridHelperClass.ClearGrid(GridQueryResults)
		' The grid's data and its custom styles are both wiped, so PrepareTableStyle, called last,
		' works on a grid with no leftover styles.
		GridHelperClass.ClearGridStyles(GridQueryResults)

		' Define user styles.  
		GridQueryResults.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)
        ' With every element removed from the Highlight style, selected cells get no look of their
        ' own. The area beyond the last row and column is painted AliceBlue.
        GridQueryResults.Styles.EmptyArea.BackColor = Color.AliceBlue

        'prepare table style
        PrepareTableStyle()

    End Sub

	''' <summary>
	''' Grid control that shows the query results
	''' </summary>
	Public Overrides ReadOnly Property GridQueryControl() As C1.Win.C1FlexGrid.C1FlexGrid
		Get
			' The grid the constructor clears and hands to the mini-graph engine is the same
			' object that is exposed here to code working through GridQueryControl.
			Return GridQueryResults
		End Get
	End Property


#End Region

#Region "Dekleracija variabli"

	''' <summary>
	''' Only a change of value has any effect: assigning the current mode raises no event and leaves
	''' the grid untouched. The ResultsMode notification fires before the grid is switched, so its
	''' handlers see the new value in mvarResultsMode while the grid still shows the old display.
	''' </summary>
	Public Property ResultsMode() As GridResultsModeEnum
		Get
			Return mvarResultsMode
		End Get
		Set(ByVal value As GridResultsModeEnum)
			If mvarResultsMode <> value Then
				mvarResultsMode = value
				OnPropertyChanged(PropertyEnum.ResultsMode, Nothing)
				' Each listed mode goes to QueryStaticResult together with ImageList16KPI and
				' ImageList32KPI and is recorded in the table style. Motion is the only listed
				' mode passed without image lists.
				Select Case mvarResultsMode
					Case GridResultsModeEnum.Spider
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.Spider, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.Spider

					Case GridResultsModeEnum.Tube
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.Tube, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.Tube

					Case GridResultsModeEnum.Motion
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.Motion, Nothing, Nothing)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.Motion

					Case GridResultsModeEnum.MiniGraph
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.MiniGraph, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.MiniGraph

					Case GridResultsModeEnum.Donut
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.Donut, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.Donut

					Case GridResultsModeEnum.PartOfSum
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.PartOfSum, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.PartOfSum

					Case GridResultsModeEnum.RowHeatMap
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.RowHeatMap, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.RowHeatMap

					Case GridResultsModeEnum.TableHeatMap
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.TableHeatMap, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.TableHeatMap

					Case GridResultsModeEnum.ColumnHeatMap
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.ColumnHeatMap, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.ColumnHeatMap

					Case GridResultsModeEnum.MiniBars
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.MiniBars, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.MiniBars

					Case GridResultsModeEnum.SideBySideBars
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.SideBySideBars, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.SideBySideBars

					Case GridResultsModeEnum.ColumnStackedBars
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.ColumnStackedBars, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.ColumnStackedBars

                    Case GridResultsModeEnum.StaticHeatMap
                        QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.StaticHeatMap, ImageList16KPI, ImageList32KPI)
                        Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.StaticHeatMap

                    Case GridResultsModeEnum.RowStackedBars
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.RowStackedBars, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.RowStackedBars

					Case GridResultsModeEnum.ColumnScreeNote
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.ColumnScreeNote, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.ColumnScreeNote

					Case GridResultsModeEnum.RowScreeNote
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.RowScreeNote, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.RowScreeNote

					Case GridResultsModeEnum.RowTreeMap
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.RowTreeMap, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.RowTreeMap
					Case GridResultsModeEnum.ColumnTreeMap
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.ColumnTreeMap, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.ColumnTreeMap

					' AssociationChart changes only the table style, and QueryStaticResult leaves
					' the grid in whatever mode it had before.
					Case GridResultsModeEnum.AssociationChart
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.AssociationChart

					' None (Normal chosen again) only clears the result's mode: Normal, assigned next, draws once.
					Case GridResultsModeEnum.None
						' The table style is not touched here, so IQueryTableStyle keeps its
						' earlier mode while mvarResultsMode holds None.
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.None)

					' Any other value, Normal included, switches the grid to Normal, which the
					' table style stores and mvarResultsMode keeps for the displays to pass on.
					' The result goes through None first, as the displays go through General, so
					' that Normal draws again over the cellset the window has redrawn.
					Case Else
						' Worked case: for a mode not listed above, the ResultsMode event has
						' already fired while mvarResultsMode held that mode, and afterwards the
						' getter returns Normal. Setting the same unlisted mode again therefore
						' counts as a change, because the stored value now differs, and the whole
						' switch runs again.
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.None)
						QueryStaticResult.SetTableResultsMode(GridQueryControl, GridResultsModeEnum.Normal, ImageList16KPI, ImageList32KPI)
						Me.IQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.Normal
						mvarResultsMode = GridResultsModeEnum.Normal
				End Select
				' This second notification is raised after the grid and table style are set, for
				' every change of value, including the None and AssociationChart branches.
				OnPropertyChanged(PropertyEnum.StaticResultsModeTable, Nothing)
			End If
		End Set
	End Property

	''' <summary>
	''' A plain flag, with no notification and no grid work, unlike ResultsMode.
	''' </summary>
	Public Property CPIsMaster() As Boolean
		Get
			Return bIsMaster
		End Get
		Set(ByVal Value As Boolean)
			bIsMaster = Value
		End Set
	End Property

#End Region

    ''' <summary>
    ''' Abstract implementation of recalculate
    ''' </summary>
    ''' <param name="MyShowHeaders"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        ' The base class runs first, and only afterwards is the grid placed on mvarPanelRect.
        MyBase.Recalculate(mvarShowHeaders)

        ' The check comes after the base call, so the base pass still runs when there is no grid.
        If GridQueryResults Is Nothing Then Exit Sub
        ' Example: a panel rectangle with Left 10, Top 40, Width 600 and Height 300 puts the grid
        ' at (10, 40) with a size of 600 x 300, so it fills the rectangle exactly.
        Dim resultsLocation As Point = New Point(mvarPanelRect.Left, mvarPanelRect.Top)
        Dim recalcSize As Size = New Size(mvarPanelRect.Width, mvarPanelRect.Height)
        GridQueryResults.Location = resultsLocation
        GridQueryResults.Size = recalcSize
    End Sub

End Class
End Namespace
