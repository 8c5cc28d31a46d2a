' Builds the measure drop-down of the chart's context menu and handles mouse clicks and moves on
' the 3D chart, linking chart points to cells of the query result grid.
' PrepareGraphMeasureMenus_AddPeriods fills menuSelectedMeasure with one item per
' QueryGraph2DAllMember and tags each item with its member; OnChangeGraphMeasure selects an item
' by name through the same click handler. On a right-click, the clicked series and point become
' grid row and column offsets from the fixed rows and columns, the popup menu is rebuilt, and the
' located position goes to OnFastMouseUp3D or OnFullMouseUp3D depending on the display mode. Mouse
' moves repeat that mapping to build the chart tooltip. Every path reads QueryTableSource and its
' QueryTableResult, so both must be set before any menu or mouse event arrives.
Imports C1.Win.C1Input
Imports C1.Win.C1Preview
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1FlexGrid
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.Ribbons
Imports GarroTix.Controls.MSOlap80.AdomdBase
Imports GarroTix.Controls.MSOlap80.CubePlayer
Imports GarroTix.Common
Imports System.Drawing.Imaging

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class CubePlayerResultsGraph2DSource
    Inherits CubePlayerGraph2DSource

#Region " CubePlayerResultsTableSource "
    ''' <summary>
    ''' Results-table source shared by every member here: it provides QueryTableResult, the
    ''' GridQueryResults grid used for hit tests and the GridQueryControl grid that gets scrolled to
    ''' a selected cell.
    ''' </summary>
    Private QueryTableSource As CubePlayerResultsTableSource
    ''' <summary>
    ''' Tooltip whose ToolTipText the 3D mouse-move handler rewrites with the axis labels and value
    ''' under the pointer, or clears when no data cell is hit.
    ''' </summary>
    Private mvarChart3DTooltips As GarroTix.Common.Tooltips
#End Region

#Region " Select OlapGridQueriesControl GridQueryResult "
    Public ReadOnly Property CubePlayerResultsTableSource() As CubePlayerResultsTableSource
        Get
#If _DevelopmentalDebug Then
            ' Trace calls like this one are compiled only when the _DevelopmentalDebug symbol is
            ' defined and have no effect on results.
            Call D(">>he+ Get-CubePlayerResultsTableSource")
#End If
            Return QueryTableSource
#If _DevelopmentalDebug Then
            Call D(">>he+ outGet-CubePlayerResultsTableSource")
#End If
        End Get
    End Property

    ''' <summary>
    ''' Reads through the CubePlayerResultsTableSource property, so QueryTableSource must not be
    ''' Nothing when this is read; a source without a result yields Nothing.
    ''' </summary>
    Public ReadOnly Property QueryTableResult() As QueryTableResult
        Get
            If (CubePlayerResultsTableSource.QueryTableResult IsNot Nothing) Then
                Return CubePlayerResultsTableSource.QueryTableResult
            End If
            Return Nothing
        End Get
    End Property
#End Region

#Region " Select Graph-Measure "
    ''' <summary>
    ''' Selects a graph measure by name as if the user had clicked its menu item. Each empty guard
    ''' branch makes the call do nothing when the name is Nothing or empty, the menu is missing,
    ''' there is no result, the result has no graph members, or the drop-down is empty. Names are
    ''' compared after ToUpper, so "sales" matches an item tagged with GraphName "Sales"; when
    ''' nothing matches, the current selection stays as it is.
    ''' </summary>
    Public Sub OnChangeGraphMeasure(ByVal MyGraphName As String)
#If _DevelopmentalDebug Then
        Call D(">>he+ SelectGraphMeasure-MyGraphName===" & MyGraphName)
#End If
        ' The Nothing test must come before the Equals call on the next branch, which would throw
        ' on a null name.
        If (MyGraphName Is Nothing) Then
#If _DevelopmentalDebug Then
            Call D(">>he+ SelectGraphMeasure-MyGraphName===" & MyGraphName)
#End If
        ElseIf (MyGraphName.Equals(String.Empty)) Then
#If _DevelopmentalDebug Then
            Call D(">>he+ SelectGraphMeasure-MyGraphName===" & MyGraphName)
#End If
        ElseIf (menuSelectedMeasure Is Nothing) Then
        ElseIf (QueryTableResult Is Nothing) Then
        ElseIf (QueryTableResult.QueryGraph2DAllMembers Is Nothing) Then
        ElseIf (QueryTableResult.QueryGraph2DAllMembers.Count <= 0) Then
        ElseIf (menuSelectedMeasure.DropDownItems.Count > 0) Then
            ' Holds the tag of the item being checked; only items built by
            ' PrepareGraphMeasureMenus_AddPeriods carry such a tag.
            Dim oQueryGraph2DAllMember As QueryGraph2DAllMember
            For Each oItem As ToolStripMenuItem In menuSelectedMeasure.DropDownItems
                If (oItem.Tag IsNot Nothing) Then
                    ' An exact type comparison, so only tags whose runtime type is exactly
                    ' QueryGraph2DAllMember are considered and other items in the drop-down are
                    ' skipped.
                    If (oItem.Tag.GetType Is GetType(QueryGraph2DAllMember)) Then
                        oQueryGraph2DAllMember = CType(oItem.Tag, QueryGraph2DAllMember)
                        If (oQueryGraph2DAllMember.GraphName.ToUpper.Equals(MyGraphName.ToUpper)) Then
                            ' Passes the matched item as sender with EventArgs.Empty, the same
                            ' arguments a real click supplies. The Return means that when two
                            ' items have the same name, only the first is used.
                            Call OnMenuStandardGraph(oItem, EventArgs.Empty)
                            Return
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the measure drop-down from the current result's graph members. Each member gets one
    ''' item whose caption, image and tag come from the member, and clicking the item calls
    ''' OnMenuStandardGraph. Call it after a new result arrives, because the mouse handler and
    ''' OnChangeGraphMeasure both depend on the items and tags it creates.
    ''' </summary>
    Private Sub PrepareGraphMeasureMenus_AddPeriods()
        Dim bIfFirst As Boolean = False
        ' Clearing the items and resetting the Tag first keeps a rebuild from adding a second set
        ' of items and discards the previously selected measure, which the mouse handler reads
        ' from this Tag.
        Me.menuSelectedMeasure.DropDownItems.Clear()
        Me.menuSelectedMeasure.Tag = Nothing

        ' QueryGraph2DAllMembers.Count is read without a null check on the collection, so a result
        ' that exists must carry a non-null member collection.
        If (QueryTableResult Is Nothing = False) Then
            If (QueryTableResult.QueryGraph2DAllMembers.Count > 0) Then
                Dim oQueryGraph2DAllMember As QueryGraph2DAllMember
                Dim oMenuItem As ToolStripMenuItem
                For Each oQueryGraph2DAllMember In QueryTableResult.QueryGraph2DAllMembers
                    ' Points each member back to this source as its IQueryGraph2DStyle before the
                    ' member is shown in the menu.
                    oQueryGraph2DAllMember.IQueryGraph2DStyle = Me
                    ' Caption rule: an all-measure member shows its GraphName only when
                    ' CheckAllName is set and otherwise shows "All"; pair and plain members always
                    ' show GraphName.
                    If (oQueryGraph2DAllMember.IsAllMeasure) Then
                        If (oQueryGraph2DAllMember.CheckAllName) Then
                            oMenuItem = New ToolStripMenuItem(oQueryGraph2DAllMember.GraphName)
                        Else
                            oMenuItem = New ToolStripMenuItem("All")
                        End If
                    ElseIf (oQueryGraph2DAllMember.IsPairMeasure) Then
                        oMenuItem = New ToolStripMenuItem(oQueryGraph2DAllMember.GraphName)
                    Else
                        oMenuItem = New ToolStripMenuItem(oQueryGraph2DAllMember.GraphName)
                    End If
                    ' Every measure item gets the same image, entry 101 of ImageList16.
                    oMenuItem.Image = ImageList16.Images(101)

                    ' The tag is the link that OnChangeGraphMeasure and the right-click handler
                    ' use to get back from a menu item to its graph member.
                    oMenuItem.Tag = oQueryGraph2DAllMember

                    ' New items are created on every rebuild, so each handler is attached to a
                    ' fresh item.
                    AddHandler oMenuItem.Click, AddressOf Me.OnMenuStandardGraph

                    Me.menuSelectedMeasure.DropDownItems.Add(oMenuItem)

                    ' Has SelectedMeasure not selected yet ?
                    If (bIfFirst = False) Then
                        ' Both branches apply the same test: the flag is set on the first member
                        ' whose GraphName equals LastMeasureName exactly, case-sensitive, and an
                        ' empty LastMeasureName never matches. After the flag is set, later
                        ' members are not compared.
                        If (QueryTableResult.IsInternalExecution) Then
                            If (QueryTableResult.LastMeasureName <> "") Then
                                If (QueryTableResult.LastMeasureName.Equals(oQueryGraph2DAllMember.GraphName)) Then
                                    bIfFirst = True
                                End If
                            End If
                        Else
                            If (QueryTableResult.LastMeasureName <> "") Then
                                If (QueryTableResult.LastMeasureName.Equals(oQueryGraph2DAllMember.GraphName)) Then
                                    bIfFirst = True
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Sub
#End Region

#Region " Mouse-Selection in Graph "
    ''' <summary>
    ''' Handles mouse-up on the 3D chart. A left click goes to the pie handler, any button other
    ''' than right is ignored, and a right click on a data point resolves the grid cell behind it,
    ''' rebuilds the popup menu, passes the resolved row and column to the fast or full selection
    ''' routine and shows the menu at the pointer. Any exception is caught and dropped, so a failed
    ''' lookup leaves the method without showing a menu.
    ''' </summary>
    Private Sub OnChartControl3DMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GraphControl3D.MouseUp

        Try
#If _DevelopmentalDebug Then
            Call D(">>he+ In-OnChartControl-MouseUp-3D")
#End If
            ' Exact type check: events from any sender other than a C1Chart3D instance are
            ' ignored.
            If (sender.GetType Is GetType(C1Chart3D) = False) Then
                Return
            End If

            ' Left-click handling is left entirely to OnGraphControlPieMoueUp; the code below runs
            ' only for the right button.
            If (e.Button = Windows.Forms.MouseButtons.Left) Then
                Call OnGraphControlPieMoueUp(sender, e)
                Return
            ElseIf (e.Button <> Windows.Forms.MouseButtons.Right) Then
                Return
            End If

            ' Only the event arguments are read below; the hit test and the menu position use
            ' GraphControl3D, not this cast sender.
            Dim oChart3D As C1Chart3D = CType(sender, C1Chart3D)

            Dim iSelRowIx As Integer
            Dim iSelColIx As Integer
            Dim iSelMeaIx As Integer
            Dim iSelMaxRowFixed As Integer
            Dim iSelSerie As Integer

            Dim oSelectedChartGroup As Chart3DGroup
            Dim iSelectedSerie As Integer
            Dim bIfSelection As Boolean
            Dim sSelectedGraphName As String
            Dim sSelGraphMeasureName As String

            Dim iSelectedGridMeasureIndex As Integer
            Dim bIfAllMeasure As Boolean

            Dim iSelectedRowTableResults As Integer
            Dim iSelectedColTableResults As Integer
            Dim oCellStyle As CellStyle

            ' Prepare Selections
            iSelRowIx = 0
            ' Indexes start at -1 as "nothing selected" markers; the hit test below overwrites the
            ' column and measure indexes.
            iSelectedSerie = -1
            iSelMeaIx = -1
            iSelMaxRowFixed = -1
            oSelectedChartGroup = oChart3D.ChartGroups.Group0
            sSelectedGraphName = ""
            bIfAllMeasure = False
            bIfSelection = False
            sSelGraphMeasureName = ""
            iSelectedGridMeasureIndex = -1
            iSelColIx = -1
            ' Catch Selection Point-xx-1
            iSelectedRowTableResults = 0
            iSelectedColTableResults = 0
            oCellStyle = Nothing
            bIfSelection = False
            ' CoordToDataIndex on Group0 writes the hit series into iSelColIx and the point into
            ' iSelectedGridMeasureIndex. The menu is built and shown only when both are zero or
            ' more, so a right-click away from the data shows nothing.
            With GraphControl3D
                '' Sel-Pt 1- Map X/Y to Data - Indexes
                .ChartGroups.Group0.ChartData.CoordToDataIndex(e.X, e.Y, iSelColIx, iSelectedGridMeasureIndex)
                ' Does the User have selected a TableResult - Cell (2D)
                If (iSelColIx >= 0 AndAlso iSelectedGridMeasureIndex >= 0) Then
#If _DevelopmentalDebug Then
                    Call D(">>he+ CtxMenu-GraphNoPie-Sel-x- Selection of Col/Measure")
#End If
                    ' Keep the clicked series and point before the indices are turned into grid
                    ' positions below.
                    iSelectedSerie = iSelColIx
                    iSelMeaIx = iSelectedGridMeasureIndex
                    ' The grid cell is found by adding the fixed-area size to the chart indexes:
                    ' the series gives the row and the point gives the column. With FixedRowCount
                    ' 2, FixedColumnCount 1, series 3 and point 4, the cell is row 5, column 5.
                    ' Variable and mixed layouts store a Cell in the grid's user data, the full
                    ' layout stores a QueryTableCell, and any other display mode skips the lookup.
                    Select Case QueryTableResult.DisplayMode
                        Case QueryContext.DisplayModeEnum.eMixedLayout, _
                            QueryContext.DisplayModeEnum.eVariableLayout
                            ' Catch Selection Point-xx-2

                            iSelectedRowTableResults += QueryTableResult.FixedRowCount
                            iSelectedColTableResults += QueryTableResult.FixedColumnCount
                            iSelectedRowTableResults += iSelColIx
                            iSelectedColTableResults += iSelectedGridMeasureIndex

                            '' Get the column associated with the selected xy graph point
                            Dim flexGrid As C1FlexGrid = Me.CubePlayerResultsTableSource.GridQueryResults
                            ' The lookup below uses GridQueryResults, while the cell scrolled into
                            ' view further down is in GridQueryControl.
                            Dim oQueryCell As Cell = Nothing
                            Dim oQueryMeasure As QueryMeasure = Nothing

                            ' GetUserData is called separately for the null test, the type test
                            ' and the cast; the exact Cell type test keeps the CType from failing.
                            If (flexGrid.GetUserData(iSelectedRowTableResults, iSelectedColTableResults) Is Nothing = False) Then
                                If ((flexGrid.GetUserData(iSelectedRowTableResults, iSelectedColTableResults)).GetType Is GetType(Cell)) Then
                                    oQueryCell = CType(flexGrid.GetUserData(iSelectedRowTableResults, iSelectedColTableResults), Cell)
                                End If
                            End If
                            ' A hit counts as a selection only when the cell holds a value; its
                            ' grid style is kept alongside.
                            If (oQueryCell Is Nothing = False) Then
                                If (oQueryCell.Value Is Nothing) Then
                                Else
                                    bIfSelection = True
                                    oCellStyle = flexGrid.GetCellStyle(iSelectedRowTableResults, iSelectedColTableResults)
                                End If
                            End If
                            flexGrid = Nothing
                            '' Get the column associated with the selected xy graph point
                        Case QueryContext.DisplayModeEnum.eFullLayout
                            ' Catch Selection Point-xx-2

                            iSelectedRowTableResults += QueryTableResult.FixedRowCount
                            iSelectedColTableResults += QueryTableResult.FixedColumnCount
                            iSelectedRowTableResults += iSelColIx
                            iSelectedColTableResults += iSelectedGridMeasureIndex

                            '' Get the column associated with the selected xy graph point
                            Dim flexGrid As C1FlexGrid = Me.CubePlayerResultsTableSource.GridQueryResults
                            ' In the full layout, cells are QueryTableCell objects and the test
                            ' uses ValueOriginal instead of Value.
                            Dim oQueryCell As QueryTableCell = Nothing
                            Dim oQueryMeasure As QueryMeasure = Nothing

                            If (flexGrid.GetUserData(iSelectedRowTableResults, iSelectedColTableResults) Is Nothing = False) Then
                                If ((flexGrid.GetUserData(iSelectedRowTableResults, iSelectedColTableResults)).GetType Is GetType(QueryTableCell)) Then
                                    oQueryCell = CType(flexGrid.GetUserData(iSelectedRowTableResults, iSelectedColTableResults), QueryTableCell)
                                End If
                            End If
                            If (oQueryCell Is Nothing = False) Then
                                If (oQueryCell.ValueOriginal Is Nothing) Then
                                Else
                                    bIfSelection = True
                                    oCellStyle = flexGrid.GetCellStyle(iSelectedRowTableResults, iSelectedColTableResults)
                                End If
                            End If
                            flexGrid = Nothing
                            '' Get the column associated with the selected xy graph point
                    End Select
                    ' Test if we have selected the All or a pair Measure
                    If (menuSelectedMeasure.Tag Is Nothing = False) Then
                        ' bIfAllMeasure becomes true only when the drop-down's Tag is exactly a
                        ' QueryGraph2DAllMember flagged IsAllMeasure; in both layouts that flag
                        ' skips the cell location step, and the menu is still shown.
                        If (menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember)) Then
                            If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsAllMeasure) Then
                                bIfAllMeasure = True
                            End If
                        End If
                    End If
                    ' Avoid Double-registration of tmMenuItems
                    If (Me.PopupMenu.Items.Count > 0) Then Me.PopupMenu.Items.Clear()
                    ' Add Graph-BasicMenutItems to the ContextMenu
                    Me.PopupMenu.Items.Add(Me.menuGraphExcludeSerie)
                    ' The separators are new objects on every click, while menuGraphExcludeSerie,
                    ' menuGraphStyle and menuSelectedMeasure are the same instances each time,
                    ' added in this fixed order.
                    Me.PopupMenu.Items.Add(New ToolStripSeparator)
                    Me.PopupMenu.Items.Add(Me.menuGraphStyle)
                    Me.PopupMenu.Items.Add(New ToolStripSeparator)
                    Me.PopupMenu.Items.Add(Me.menuSelectedMeasure)
#If _DevelopmentalDebug Then
                    Call D(">>he+ SwitchCase-InteropAdomdResultsGraph2DSource-AddSelectedMeasuresNoPie-2D-432-x. iSelCol=" & iSelColIx.ToString & ", iSelectedGridMeasureIndex=" & iSelectedGridMeasureIndex.ToString & ", bIfSelection=" & bIfSelection)
#End If
                    ' Add Graph-BasicMenutItems to the ContextMenu Select Measures-Menus
                    Select Case QueryTableResult.DisplayMode
                        ' In variable and mixed layouts, a selection of all measures, a pair
                        ' measure or a stacked graph leaves the grid as it is; only the remaining
                        ' case locates and shows a cell and then calls OnFastMouseUp3D.
                        Case QueryContext.DisplayModeEnum.eMixedLayout, _
                             QueryContext.DisplayModeEnum.eVariableLayout
                            ' Set-to-False AllMeasure
                            If (bIfAllMeasure) Then

                            ElseIf (QueryGraph2DAllMember IsNot Nothing AndAlso QueryGraph2DAllMember.IsPairMeasure) Then
                                ' Do Nothing on a PairMeasure

                            ElseIf (QueryGraph2DAllMember IsNot Nothing AndAlso QueryGraph2DAllMember.IfStacked) Then
                                ' Do Nothing on a StackedTrigger
                            Else
#If _DevelopmentalDebug Then
                                Call D(">>he+ InteropAdomdResultsGraph2DSource-OnMouseUp(VariableLayout-ColLayout with Measures xm-1-Add Select-Measures-Menus-333. iSelectedGridMeasureIndex=" & iSelectedGridMeasureIndex.ToString)
#End If
                                ' The grid row and column computed above become the default
                                ' result; the measure-axis cases below may replace them, and the
                                ' final pair is passed to OnFastMouseUp3D together with the chart
                                ' and the mouse event.
                                iSelectedGridMeasureIndex = iSelectedRowTableResults
                                iSelColIx = iSelectedColTableResults

                                ' Find cell for selcted-Measure in Col-Row=0
                                Select Case QueryTableResult.MeasuresAxisPosition
                                    ' Measures on columns. When no graph member is selected, or
                                    ' the Tag is of another type, or the name is empty, the column
                                    ' is point times measure count plus the fixed columns: point 2
                                    ' with 3 measures and 1 fixed column gives column 7.
                                    Case 0 ' MeasureDefaultAxis = Cols
                                        ' Catch Selection Point-xx-2
                                        If (QueryTableResult.QueryMeasures Is Nothing) Then
                                        ElseIf (QueryTableResult.QueryMeasures.Count <= 0) Then
                                        Else
#If _DevelopmentalDebug Then
                                            Call D(">>he+ CtxMenu-StckBar-Sel-4322. iSelectedGridMeasureIndex=" & iSelectedGridMeasureIndex.ToString)
#End If
                                            If (menuSelectedMeasure.Tag Is Nothing) Then
                                                iSelColIx = (iSelMeaIx * QueryTableResult.QueryMeasures.Count) + QueryTableResult.FixedColumnCount
                                            Else
                                                ' Reset-to-FirstColumn--Set-to-False AllMeasureAxis
                                                If (menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember)) Then
                                                    ' A selected graph member means a named measure,
                                                    ' whose column is searched for in the header rows
                                                    ' below instead of computed.
                                                    sSelectedGraphName = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).GraphName
                                                Else
                                                    iSelColIx = (iSelMeaIx * QueryTableResult.QueryMeasures.Count) + QueryTableResult.FixedColumnCount
                                                    ' Exit Select leaves only the measure-axis Select
                                                    ' Case, so OnFastMouseUp3D is still called with the
                                                    ' computed column.
                                                    Exit Select
                                                End If

                                                If (sSelectedGraphName = "") Then
                                                    iSelColIx = (iSelMeaIx * QueryTableResult.QueryMeasures.Count) + QueryTableResult.FixedColumnCount
                                                Else
#If _DevelopmentalDebug Then
                                                    Call D(">>he+ PieChartBar-Sel-43222. sSelectedGraphName=" & sSelectedGraphName)
#End If
                                                    ' The row comes from the clicked series plus the
                                                    ' fixed rows. The match counter starts at -1, so the
                                                    ' first matching header column makes it 0 and it can
                                                    ' be compared directly with the zero-based point
                                                    ' index.
                                                    iSelectedRowTableResults = iSelectedSerie + QueryTableResult.FixedRowCount
                                                    iSelectedColTableResults = -1

                                                    ' Select on ColHeader-measures-Axis
                                                    If (QueryTableSource Is Nothing = False) AndAlso (QueryTableResult Is Nothing = False AndAlso QueryTableSource.GridQueryControl Is Nothing = False) Then
                                                        Dim flexGrid As C1FlexGrid
                                                        Dim oQueryMeasure As QueryMeasure
                                                        Dim iColTransitionOffset As Integer
                                                        Dim oQueryCell As Cell
                                                        Dim bFirstSelectionAxis As Boolean

                                                        iColTransitionOffset = 0
                                                        iColTransitionOffset = 1 - QueryTableResult.QueryAxisObjects.Count
                                                        flexGrid = Me.QueryTableSource.GridQueryControl
                                                        oQueryCell = Nothing
                                                        oQueryMeasure = Nothing

                                                        ' Scans the data columns from
                                                        ' QueryTableSource.FixedColumnCount, and within each
                                                        ' column the fixed header rows, for a Member on
                                                        ' level "[Measures].[MeasuresLevel]" whose Caption
                                                        ' equals the selected graph name. The point index
                                                        ' chooses which match is used: with point 1, the
                                                        ' second column headed by that measure is selected.
                                                        bFirstSelectionAxis = False
                                                        If (flexGrid.Rows.Fixed > 0) Then
                                                            For iCol As Integer = QueryTableSource.FixedColumnCount To flexGrid.Cols.Count - 1
                                                                For iHeaderRow As Integer = 0 To flexGrid.Rows.Fixed - 1
                                                                    ' Find-First-QueryMeasure in iCol
                                                                    If (flexGrid.GetUserData(iHeaderRow, iCol) Is Nothing = False) Then
                                                                        If ((flexGrid.GetUserData(iHeaderRow, iCol)).GetType Is GetType(Member)) Then
                                                                            If (CType(flexGrid.GetUserData(iHeaderRow, iCol), Member).LevelName.Equals("[Measures].[MeasuresLevel]") AndAlso CType(flexGrid.GetUserData(iHeaderRow, iCol), Member).Caption.Equals(sSelectedGraphName)) Then
                                                                                iSelectedColTableResults += 1
                                                                                ' Exit For leaves only the header-row loop;
                                                                                ' bFirstSelectionAxis then stops the column loop.
                                                                                ' When nothing matches, iSelColIx keeps the grid
                                                                                ' column set earlier.
                                                                                If (iSelectedColTableResults = iSelMeaIx) Then
                                                                                    iSelColIx = iCol
                                                                                    bFirstSelectionAxis = True
                                                                                    Exit For
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                Next
                                                                If (bFirstSelectionAxis = True) Then
                                                                    ' Select-Column
                                                                    Exit For
                                                                End If
                                                            Next
                                                        End If
                                                        ' The found position is scrolled into view only when
                                                        ' that cell of GridQueryControl holds an exact Cell
                                                        ' object.
                                                        If (flexGrid.GetUserData(iSelectedRowTableResults, iSelColIx) Is Nothing = False) Then
                                                            If ((flexGrid.GetUserData(iSelectedRowTableResults, iSelColIx)).GetType Is GetType(Cell)) Then
                                                                oQueryCell = CType(flexGrid.GetUserData(iSelectedRowTableResults, iSelColIx), Cell)
                                                            End If
                                                        End If
                                                        If (oQueryCell Is Nothing = False) Then
                                                            flexGrid.ShowCell(iSelectedRowTableResults, iSelColIx)

                                                        End If
                                                        flexGrid = Nothing
                                                    End If
                                                End If
                                            End If
                                        End If
                                    ' Measures on rows. The row is series times measure count plus
                                    ' the fixed rows: series 2 with 3 measures and 1 fixed row
                                    ' gives row 7; the column stays the one computed from the
                                    ' point.
                                    Case 1 ' MeasureDefaultAxis = Rows
                                        If (QueryTableResult.QueryMeasures Is Nothing) Then
                                        ElseIf (QueryTableResult.QueryMeasures.Count <= 0) Then
                                        Else
                                            iSelectedGridMeasureIndex = (iSelectedSerie * QueryTableResult.QueryMeasures.Count) + QueryTableResult.FixedRowCount

                                            Dim oGraphLabel As GraphLabel = Nothing

                                            ' The series is looked up in GraphControl's first
                                            ' chart group, not in the 3D chart, and a GraphLabel
                                            ' stored in that series' Tag replaces the computed row
                                            ' with its Index.
                                            If (Me.GraphControl.ChartGroups(0).ChartData.SeriesList(iSelectedSerie).Tag Is Nothing = False) Then
                                                If (Me.GraphControl.ChartGroups(0).ChartData.SeriesList(iSelectedSerie).Tag.GetType Is GetType(GraphLabel)) Then
                                                    oGraphLabel = CType(Me.GraphControl.ChartGroups(0).ChartData.SeriesList(iSelectedSerie).Tag, GraphLabel)
                                                End If
                                            End If
                                            If (oGraphLabel Is Nothing = False) Then
                                                iSelectedGridMeasureIndex = oGraphLabel.Index
                                            End If
                                            ' Scrolling happens only when the source, the result
                                            ' and GridQueryControl all exist and the target holds
                                            ' an exact Cell object.
                                            If (QueryTableSource Is Nothing = False) AndAlso (QueryTableResult Is Nothing = False AndAlso QueryTableSource.GridQueryControl Is Nothing = False) Then
                                                '' Get the column associated with the selected xy graph point
                                                Dim flexGrid As C1FlexGrid = Me.QueryTableSource.GridQueryControl
                                                Dim oQueryCell As Cell
                                                Dim oQueryMeasure As QueryMeasure

                                                oQueryCell = Nothing
                                                oQueryMeasure = Nothing
                                                If (flexGrid.GetUserData(iSelectedGridMeasureIndex, iSelColIx) Is Nothing = False) Then
                                                    If ((flexGrid.GetUserData(iSelectedGridMeasureIndex, iSelColIx)).GetType Is GetType(Cell)) Then
                                                        oQueryCell = CType(flexGrid.GetUserData(iSelectedGridMeasureIndex, iSelColIx), Cell)
                                                    End If
                                                End If
                                                If (oQueryCell Is Nothing = False) Then
                                                    flexGrid.ShowCell(iSelectedGridMeasureIndex, iSelColIx)
                                                End If
                                                flexGrid = Nothing
                                                '' Get the column associated with the selected xy graph point
                                            End If
                                        End If
                                End Select

                                ' Select on Grid - Description
                                Me.OnFastMouseUp3D(oChart3D, iSelectedGridMeasureIndex, iSelColIx, e)
                            End If
                        ' In the full layout the same three kinds of selection are skipped. The
                        ' remaining case starts from the raw series and point rather than grid
                        ' positions, adjusts them by measure axis, and passes the result to
                        ' OnFullMouseUp3D.
                        Case QueryContext.DisplayModeEnum.eFullLayout
                            ' Set-to-False AllMeasure
                            If (bIfAllMeasure) Then
                            ElseIf (QueryGraph2DAllMember IsNot Nothing AndAlso QueryGraph2DAllMember.IsPairMeasure) Then
                                ' No-VariableLayout-Select-GraphType-xz
                            ElseIf (QueryGraph2DAllMember IsNot Nothing AndAlso QueryGraph2DAllMember.IfStacked) Then
                                ' No-Stacked-Select-GraphType
                            Else
                                ' Catch Selection Point-xx-2
                                iSelectedGridMeasureIndex = iSelectedSerie
                                iSelColIx = iSelMeaIx

                                ' Find cell for selcted-Measure in Col-Row=0
                                Select Case QueryTableResult.MeasuresAxisPosition
                                    Case 0 ' MeasureDefaultAxis = Cols
                                        If (QueryTableResult.QueryMeasures Is Nothing) Then
                                        ElseIf (QueryTableResult.QueryMeasures.Count <= 0) Then
                                        Else
                                            ' Select Result Cell FullLayout
                                            Dim iScreenRow As Integer = -1

                                            ' On a filtered grid the series number counts only
                                            ' visible rows, so it is turned back into a data row.
                                            ' Visible rows are counted from -1; with FixedRowCount
                                            ' 1, row 2 hidden and series 1, row 1 counts as 0 and
                                            ' row 3 as 1, giving index 3 - 1 = 2.
                                            If (QueryTableResult.IsGridFiltered) Then
                                                For iColHeader As Integer = QueryTableResult.FixedRowCount To QueryTableResult.RowCount + QueryTableResult.FixedRowCount - 1
                                                    If (Me.Grid.Rows.Item(iColHeader).Visible) Then
                                                        iScreenRow += 1
                                                        ' Rows hidden by the filter are not counted, so each
                                                        ' visible row gets the next screen number.
                                                        If (iSelectedGridMeasureIndex = iScreenRow) Then
                                                            iSelectedGridMeasureIndex = iColHeader - QueryTableResult.FixedRowCount
                                                            Exit For
                                                        End If
                                                    End If
                                                Next
                                            End If
#If _DevelopmentalDebug Then
                                            Call D(">>he+ CtxMenu-StckBar-Sel-48783. iSelectedGridMeasureIndex=" & iSelectedGridMeasureIndex.ToString)
#End If
                                            ' Unlike the variable layout, no fixed-column offset
                                            ' is added here: point 2 with 3 measures gives column
                                            ' 6.
                                            If (menuSelectedMeasure.Tag Is Nothing) Then
                                                iSelColIx = (iSelMeaIx * QueryTableResult.QueryMeasures.Count)
                                            Else
                                                ' Reset-to-FirstColumn--Set-to-False AllMeasureAxis
                                                If (menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember)) Then
                                                    sSelectedGraphName = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).GraphName
                                                Else
                                                    iSelColIx = (iSelMeaIx * QueryTableResult.QueryMeasures.Count)
                                                    Exit Select
                                                End If

                                                If (sSelectedGraphName = "") Then
                                                    iSelColIx = (iSelMeaIx * QueryTableResult.QueryMeasures.Count)
                                                Else
                                                    ' The row for the search adds the fixed rows to the
                                                    ' series and is used directly as the first index of
                                                    ' DataArray. The counter starts at -1 so that the
                                                    ' first match lines up with point 0.
                                                    iSelectedRowTableResults = iSelectedSerie + QueryTableResult.FixedRowCount
                                                    iSelectedColTableResults = -1

                                                    If (QueryTableResult.DataArray IsNot Nothing) Then
                                                        ' Walks every column of that DataArray row and picks
                                                        ' the point-th cell whose CellMeasureCaption equals
                                                        ' the selected graph name, for example the second
                                                        ' "Sales" cell when the point is 1.
                                                        For iCol As Integer = QueryTableResult.DataArray.GetLowerBound(1) To QueryTableResult.DataArray.GetUpperBound(1)
                                                            Dim oQueryCell As QueryTableCell = CType(QueryTableResult.DataArray.GetValue(iSelectedRowTableResults, iCol), QueryTableCell)
                                                            If (oQueryCell.CellMeasureCaption = sSelectedGraphName) Then
                                                                iSelectedColTableResults += 1
                                                                If (iSelectedColTableResults = iSelMeaIx) Then
                                                                    iSelColIx = iCol
                                                                    ' The fixed columns are subtracted so that the
                                                                    ' column, like the row, is an index relative to the
                                                                    ' data area when passed on.
                                                                    iSelColIx -= QueryTableResult.FixedColumnCount
                                                                    Exit For
                                                                End If
                                                            End If
                                                        Next iCol
                                                    End If
                                                End If
                                            End If
                                        End If
                                    ' Measures on rows in the full layout use the same row formula
                                    ' as the variable layout, point times measure count plus the
                                    ' fixed rows, with no GraphLabel override.
                                    Case 1 ' MeasureDefaultAxis = Rows
                                        If (QueryTableResult.QueryMeasures Is Nothing) Then
                                        ElseIf (QueryTableResult.QueryMeasures.Count <= 0) Then
                                        Else
                                            iSelectedGridMeasureIndex = (iSelectedSerie * QueryTableResult.QueryMeasures.Count) + QueryTableResult.FixedRowCount
                                        End If
                                End Select
                                '' Select on Grid - Description

                                Me.OnFullMouseUp3D(oChart3D, iSelectedGridMeasureIndex, iSelColIx, e)
                            End If
                    End Select
                    ' Call-Context-Menu--e.X, e.Y
                    Me.PopupMenu.Show(Me.GraphControl3D.PointToScreen(New Point(e.X, e.Y)))
                End If
            End With
            ' Define GraphType
            iSelSerie = 5
#If _DevelopmentalDebug Then
            Call D(">>he+ PrepareGraph2DTypesPieBar-3D---Out")
#End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " Mouse-Move in Graph "

    ''' <summary>
    ''' Runs on every mouse move over the 3D chart, for any button, and keeps the tooltip in line
    ''' with the data point under the pointer. It repeats the right-click hit test and grid lookup,
    ''' then builds a three-part text from the X label, the Y label and the point value. Exceptions
    ''' are dropped and the text built so far is still applied.
    ''' </summary>
    Private Sub ChartControl3D_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GraphControl3D.MouseMove

        Dim bIfSelection As Boolean = False
        ' Without initializers, both start at 0, so the additions below give the fixed offset plus
        ' the chart index.
        Dim iSelectedRowTableResults As Integer
        Dim iSelectedColTableResults As Integer
        Dim sTooltipText As String = ""
        Dim oCellStyle As CellStyle = Nothing
        Dim iSelColIx As Integer = -1
        Dim iSelectedGridMeasureIndex As Integer = -1

        Dim pointChartData As PointF
        bIfSelection = False
        Try
            With GraphControl3D
                '' Sel-Pt 1- Map X/Y to Data - Indexes
                .ChartGroups.Group0.ChartData.CoordToDataIndex(e.X, e.Y, iSelColIx, iSelectedGridMeasureIndex)
                ' Positions off the data leave bIfSelection false, which clears the tooltip below.
                If (iSelColIx >= 0 AndAlso iSelectedGridMeasureIndex >= 0) Then
                    ' The grid lookup matches the right-click handler: Cell objects with Value in
                    ' variable and mixed layouts, QueryTableCell objects with ValueOriginal in the
                    ' full layout.
                    Select Case QueryTableResult.DisplayMode
                        Case QueryContext.DisplayModeEnum.eMixedLayout, _
                             QueryContext.DisplayModeEnum.eVariableLayout
                            iSelectedRowTableResults += QueryTableResult.FixedRowCount
                            iSelectedColTableResults += QueryTableResult.FixedColumnCount
                            iSelectedRowTableResults += iSelColIx
                            iSelectedColTableResults += iSelectedGridMeasureIndex

                            '' Get the column associated with the selected xy graph point
                            Dim flexGrid As C1FlexGrid = Me.CubePlayerResultsTableSource.GridQueryResults
                            Dim oQueryCell As Cell = Nothing
                            Dim oQueryMeasure As QueryMeasure = Nothing

                            If (flexGrid.GetUserData(iSelectedRowTableResults, iSelectedColTableResults) Is Nothing = False) Then
                                If ((flexGrid.GetUserData(iSelectedRowTableResults, iSelectedColTableResults)).GetType Is GetType(Cell)) Then
                                    oQueryCell = CType(flexGrid.GetUserData(iSelectedRowTableResults, iSelectedColTableResults), Cell)
                                End If
                            End If
                            If (oQueryCell Is Nothing = False) Then
                                If (oQueryCell.Value Is Nothing) Then
                                Else
                                    bIfSelection = True
                                    oCellStyle = flexGrid.GetCellStyle(iSelectedRowTableResults, iSelectedColTableResults)
                                End If
                            End If
                            flexGrid = Nothing
                            '' Get the column associated with the selected xy graph point
                        Case QueryContext.DisplayModeEnum.eFullLayout
                            iSelectedRowTableResults += QueryTableResult.FixedRowCount
                            iSelectedColTableResults += QueryTableResult.FixedColumnCount
                            iSelectedRowTableResults += iSelColIx
                            iSelectedColTableResults += iSelectedGridMeasureIndex

                            '' Get the column associated with the selected xy graph point
                            Dim flexGrid As C1FlexGrid = Me.CubePlayerResultsTableSource.GridQueryResults
                            Dim oQueryCell As QueryTableCell = Nothing
                            Dim oQueryMeasure As QueryMeasure = Nothing

                            If (flexGrid.GetUserData(iSelectedRowTableResults, iSelectedColTableResults) Is Nothing = False) Then
                                If ((flexGrid.GetUserData(iSelectedRowTableResults, iSelectedColTableResults)).GetType Is GetType(QueryTableCell)) Then
                                    oQueryCell = CType(flexGrid.GetUserData(iSelectedRowTableResults, iSelectedColTableResults), QueryTableCell)
                                End If
                            End If
                            If (oQueryCell Is Nothing = False) Then
                                If (oQueryCell.ValueOriginal Is Nothing) Then
                                Else
                                    bIfSelection = True
                                    oCellStyle = flexGrid.GetCellStyle(iSelectedRowTableResults, iSelectedColTableResults)
                                End If
                            End If
                            flexGrid = Nothing
                            '' Get the column associated with the selected xy graph point
                    End Select
                End If
            End With

            ' The tooltip is cleared and the method ends early when no cell value is hit, so the
            ' change check at the end is skipped.
            If (bIfSelection AndAlso Not (oCellStyle Is Nothing)) Then
                ' The X value label is indexed by the series and the Y value label by the point,
                ' the same indexes the hit test produced.
                sTooltipText = GraphControl3D.ChartArea.AxisX.ValueLabels(iSelColIx).Text & ControlChars.NewLine
                sTooltipText = sTooltipText & GraphControl3D.ChartArea.AxisY.ValueLabels(iSelectedGridMeasureIndex).Text & ControlChars.NewLine
                sTooltipText = sTooltipText & ControlChars.NewLine
                ' The value is read from GraphControl's data, not from the 3D chart, at the same
                ' series and point.
                pointChartData = GraphControl.ChartGroups.Group0.ChartData.SeriesList(iSelColIx).PointData(iSelectedGridMeasureIndex)
                ' "#,#.00" adds thousands separators and two decimals: 1234.5 gives "1,234.50",
                ' and 0.5 gives ".50" because the pattern has no forced leading zero.
                sTooltipText = sTooltipText & Format(pointChartData.Y, "#,#.00")
            Else
                Me.mvarChart3DTooltips.ToolTipText = ""
                Exit Sub
            End If
        Catch ex As Exception
        End Try

        ' Writes only when the text has changed, so moving within the same point leaves
        ' ToolTipText untouched. After an exception the text may still be empty, and that empty
        ' text then clears the tooltip.
        If (sTooltipText <> Me.mvarChart3DTooltips.ToolTipText) Then
            Me.mvarChart3DTooltips.ToolTipText = sTooltipText
        End If
    End Sub
#End Region

End Class

End Namespace
