' Builds tooltip text for a 2D C1Chart as the mouse moves over it. The text comes from legend
' labels, the linked results grid, the query's DataArray of cells or GroupSetter objects,
' depending on the chart kind and the display mode. The handler first finds the chart region. In
' the plot area it probes chart group 1 for waterfall charts and then group 0, and each hit within
' the distance tolerance passes through a display-mode branch and, in the group 0 pass, through
' the all-measure, pair, Pareto and stacked branches, where a later assignment replaces earlier
' text. The Tag of menuSelectedMeasure, a QueryGraph2DAllMember, steers the branches, while
' QueryTableResult, QueryTableSource and Grid supply the grid geometry and cells, and the finished
' text reaches mvarTooltip only when it differs from the current text.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryContextDefinitions
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports C1.Win.C1Preview
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1FlexGrid
Imports C1.Win
Imports C1.Win.C1Input
Imports C1.Win.C1Command
Imports GarroTix.Connectors.MSOlap80.CommonDefinitions
Imports GarroTix.Connectors.MSOlap80.CommonErrorInfo.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Dialogs
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.ControlBase.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.MiningQueryContext
Imports GarroTix.Controls.DockingManager
Imports GarroTix.Common
Imports GarroTix.Common.ToolTip
Imports GarroTix.Safehouse
Imports GarroTix.Orion
Imports GarroTix.Orion.Utility

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsGraph2DSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerGraph2DSource

#Region "Mouse Events Handling"

    ''' <summary>
    ''' Builds the tooltip for the legend entry or data point under the mouse. Where a matching grid
    ''' cell exists, the grid scrolls to it. mvarTooltip is set only when the text changes.
    ''' </summary>
    Protected Overrides Sub OnGraphControlMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GraphControl.MouseMove
        ' With tooltips off, the text is cleared on every move.
        If (ShowToolTip = False) Then
            mvarTooltip.ToolTipText = ""
        Else
            ' Only a sender of exactly C1Chart is handled. A derived chart type fails this test
            ' and leaves the tooltip unchanged.
            If (sender.GetType Is GetType(C1Chart)) = False Then Exit Sub
            ' graph is the sender seen as a chart. The region test, the legend hit test and the
            ' measure-as-label, Pareto and stacked branches read through graph, while other
            ' lookups go through GraphControl or Chart2DControl.
            Dim graph As C1.Win.C1Chart.C1Chart
            graph = CType(sender, C1.Win.C1Chart.C1Chart)
            ' The group indices address the first and second chart groups. The legend hit test
            ' takes iGroupIndex1 as an argument and can overwrite it, but cGroup1 has already been
            ' read from index 0 by then.
            Dim iGroupIndex1 As Integer = 0
            Dim iGroupIndex2 As Integer = 1
            ' The -1 starting values mean no hit. SeriesFromCoord and CoordToDataIndex fill them
            ' in, and the range checks further down compare them against 0 before any of them is
            ' used as an index.
            Dim iSeriesIndex As Integer = -1
            Dim iStartPositionIndex As Integer = -1
            Dim iEndPositionIndex As Integer = -1
            ' iDataIndex stays -1 unless a plot-area probe hits. It is read by the Pareto branch
            ' at the end, which needs the plotted position rather than the remapped one.
            Dim iDataIndex As Integer = -1
            ' Group 0 must exist. cGroup2 stays Nothing with one group, and the waterfall probe
            ' tests for that.
            Dim cGroup1 As ChartGroup = graph.ChartGroups.Item(iGroupIndex1)
            Dim cGroup2 As ChartGroup
            If graph.ChartGroups.Count > 1 Then
                cGroup2 = graph.ChartGroups.Item(iGroupIndex2)
            End If
            Dim cRegion As C1.Win.C1Chart.ChartRegionEnum
            ' Regions other than legend and plot area leave ToolTipText empty, which clears the
            ' tooltip below.
            cRegion = graph.ChartRegionFromCoord(e.X, e.Y)
            ' ToolTipText collects the text for this move and starts empty. Each branch either
            ' assigns it, appends to it or leaves it empty, and whatever it holds at the end is
            ' compared with the current tooltip.
            Dim ToolTipText As String
            Dim strMeasureName As String
            ToolTipText = ""
            strMeasureName = ""
            ' bMeasuresAreSeries is set in either probe when the selected measure is IsAllMeasure,
            ' and nothing resets it. Once the waterfall probe sets it, it stays True for the group
            ' 0 pass.
            Dim bMeasuresAreSeries = False
            ' m_strCaption records the caption of whichever item supplied the text: the legend
            ' label, the cell's formatted value, the DataArray cell or the GroupSetter.
            Dim m_strCaption As String = ""
            ' i_real and i_column are the grid row and column of the cell behind a point. i_row
            ' and i_index serve the search for a measure caption, and i_col and i_loop are that
            ' search's loop counters.
            Dim i_real As Integer
            Dim i_column As Integer
            Dim i_row As Integer
            Dim i_index As Integer
            Dim i_col As Integer
            Dim i_loop As Integer
            ' qct holds a QueryTableCell from DataArray. The ModeGraph caption search uses it as a
            ' scratch variable, and the final DataArray read then overwrites it.
            Dim qct As QueryTableCell
            Try
                'Point On Legend
                Select Case cRegion
                    ' In the legend, iSeriesIndex comes from the legend hit test rather than from
                    ' a data point. Stacked and all-measure charts leave the legend without a
                    ' tooltip and keep the previous text.
                    Case C1.Win.C1Chart.ChartRegionEnum.Legend
                        ' These DirectCasts read menuSelectedMeasure.Tag before the Nothing and
                        ' type tests below. A Tag that is Nothing or of another type throws here,
                        ' and the outer Catch clears the tooltip.
                        If DirectCast(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IfStacked Then Exit Sub
                        If (DirectCast(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsAllMeasure) Then Exit Sub
                        ' Pair measures get a legend tooltip only when they are scatter charts. A
                        ' pair chart that is not a scatter chart exits without changing the text.
                        If (DirectCast(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsPairMeasure) AndAlso ((DirectCast(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsItScatter) = False) Then Exit Sub
                        ' SeriesFromCoord returns False when the pointer is inside the legend but
                        ' not on an entry. The region Select then ends with ToolTipText empty, and
                        ' the tooltip is cleared.
                        If (graph.Legend.SeriesFromCoord(e.X, e.Y, iGroupIndex1, iSeriesIndex) = True) Then
                            ' Exit Sub skips the final comparison, so the tooltip keeps its
                            ' previous text. Exit Select instead falls through and the tooltip is
                            ' set to the empty ToolTipText.
                            If (iSeriesIndex < 0) Then Exit Sub
                            If QueryTableResult.QueryMeasures Is Nothing Then Exit Select
                            If QueryTableResult.QueryMeasures.Count <= 0 Then Exit Select
                            If menuSelectedMeasure.Tag Is Nothing Then Exit Select
                            ' The test uses GetType Is, so an exact QueryGraph2DAllMember is
                            ' required here. The DirectCasts above would also accept a subclass,
                            ' but such a Tag ends the legend case with an empty tooltip.
                            If menuSelectedMeasure.Tag.GetType IsNot GetType(QueryGraph2DAllMember) Then Exit Select
                            Dim graphMeasure = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember)
                            If (graphMeasure.LegendLabels Is Nothing) Then Exit Select
                            If (graphMeasure.LegendLabels.Count <= 0) Then Exit Select
                            ' Non-scatter legends need a GraphLabel with a Tag. A missing label or
                            ' Tag exits without changing the tooltip.
                            If ((DirectCast(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsItScatter) = False) Then
                                ' Example: with three LegendLabels, a hit on legend series 3 exits
                                ' with an empty tooltip. Series 0 to 2 go on to the lookup keyed
                                ' by the series Label.
                                If (iSeriesIndex >= graphMeasure.LegendLabels.Count) Then Exit Select
                                Dim oLegendLabel As GraphLabel = Nothing
                                ' Legend labels are looked up by the series Label text, not by
                                ' position. LegendLabels must be keyed by the same strings the
                                ' series carry.
                                oLegendLabel = graphMeasure.LegendLabels.Item(cGroup1.ChartData.SeriesList.Item(iSeriesIndex).Label)
                                If (oLegendLabel Is Nothing) Then Exit Sub
                                If oLegendLabel.Tag Is Nothing Then Exit Sub
                                ' The label's ShortToolTip becomes the whole tooltip. Its Caption
                                ' is only recorded in m_strCaption.
                                ToolTipText = oLegendLabel.ShortToolTip
                                m_strCaption = oLegendLabel.Caption
                            Else
                                ' Scatter legends show the series label itself, bounded by the
                                ' series count of group 0 rather than by LegendLabels.
                                If (iSeriesIndex >= Chart2DControl.ChartGroups(0).ChartData.SeriesList.Count) Then Exit Select
                                ' Example: a series labelled "North" shows exactly "North", with
                                ' no indent and no line breaks, unlike the plot-area texts.
                                ToolTipText = Chart2DControl.ChartGroups(0).ChartData.SeriesList.Item(iSeriesIndex).Label
                                m_strCaption = ""
                            End If
                        End If
                        'Point On Plot Area
                    Case C1.Win.C1Chart.ChartRegionEnum.PlotArea
                        ' iSeries is the focus mode passed to CoordToDataIndex, not a series
                        ' number. XandYCoord takes distance in both directions unless the area
                        ' case below narrows it to X.
                        Dim iSeries As C1.Win.C1Chart.CoordinateFocusEnum = CoordinateFocusEnum.XandYCoord
                        ' Stacking is read from group 0 only. It matters only for area charts,
                        ' where both settings give a zero tolerance but only the unstacked case
                        ' narrows the focus to X.
                        Dim bIsAxisStacked As Boolean = cGroup1.Stacked
                        ' iEndPositionIndex receives the distance reported by CoordToDataIndex. A
                        ' hit counts only when that distance is at most iMaxLevel: within 5 for
                        ' most chart types, and exactly on the element (0) for area and bar.
                        Dim iMaxLevel As Integer = 5

                        Select Case cGroup1.ChartType
                            Case Chart2DTypeEnum.Area
                                If bIsAxisStacked = False Then
                                    ' Unstacked area uses the X coordinate only, so the nearest
                                    ' point along the horizontal axis is taken whatever its
                                    ' height.
                                    iSeries = CoordinateFocusEnum.XCoord
                                    iMaxLevel = 0
                                Else
                                    iMaxLevel = 0
                                End If

                            Case Chart2DTypeEnum.Bar
                                iMaxLevel = 0

                        End Select
                        ' For waterfall charts the second group is probed first. The Nothing test
                        ' keeps one-group charts out, and AndAlso stops CoordToDataIndex from
                        ' being called on Nothing.
                        If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsWatterFalls = True) _
                         AndAlso (Not (cGroup2 Is Nothing)) AndAlso (cGroup2.CoordToDataIndex(e.X, e.Y, iSeries, iSeriesIndex, iStartPositionIndex, iEndPositionIndex) = True) Then
                            ' A hit needs a non-negative series, a non-negative point and a
                            ' distance no larger than iMaxLevel. Example: a reported distance of 3
                            ' passes on a line chart (tolerance 5) but is ignored on a bar chart
                            ' (tolerance 0).
                            If (iSeriesIndex >= 0) AndAlso ((iStartPositionIndex >= 0) _
                             AndAlso (iEndPositionIndex <= iMaxLevel)) Then
                                ' iDataIndex keeps the plotted position before the Pareto remap.
                                ' The Pareto tooltip later reads chart points through iDataIndex,
                                ' while grid and group lookups use the remapped
                                ' iStartPositionIndex.
                                iDataIndex = iStartPositionIndex
                                If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsPareto) Then
                                    ' Y3 of series 0 holds a 1-based position for each plotted
                                    ' point, and subtracting 1 makes it zero-based: Y3 = 4 gives
                                    ' position 3. CType rounds a fractional Y3 to the nearest
                                    ' integer.
                                    iStartPositionIndex = CType(Chart2DControl.ChartGroups(0).ChartData.SeriesList(0).Y3(iStartPositionIndex), Integer) - 1
                                End If

                                ' bMeasuresAreSeries makes the display-mode branches exit at once.
                                ' In the group 0 pass, the GroupSetter block further down then
                                ' builds the tooltip.
                                If (Not (menuSelectedMeasure.Tag Is Nothing)) AndAlso (menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember)) Then
                                    ' IsAllMeasure is tested after the Pareto remap. An
                                    ' all-measure chart that is also Pareto reaches the
                                    ' GroupSetter block with the remapped position.
                                    If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsAllMeasure) Then
                                        bMeasuresAreSeries = True
                                    End If
                                End If
                                ' mvarDisplayMode picks the data source. A value that matches
                                ' neither case leaves ToolTipText as it is and moves on to the
                                ' group 0 probe.
                                Select Case mvarDisplayMode

                                    Case DisplayModeEnum.ModeGridAndGraph, DisplayModeEnum.ModeNone
                                        ' Each Exit Select in this case leaves the display-mode
                                        ' Select, not the region Select, so the group 0 probe that
                                        ' follows still runs.
                                        If (bMeasuresAreSeries = True) Then Exit Select
                                        ' Pair measures take the grid lookup only when their
                                        ' points are shown separately, and stacked charts always
                                        ' skip it.
                                        If ((CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsPairMeasure) AndAlso (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).MeasurePairSeparatePoints = False)) Then Exit Select
                                        If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IfStacked) Then Exit Select
                                        ' i_real starts as the series number offset by the fixed
                                        ' rows. The ColumnsAxis loop turns it into a real grid
                                        ' row, and the RowsAxis case replaces it with its own
                                        ' formula.
                                        i_real = iSeriesIndex + QueryTableResult.FixedRowCount
                                        Dim i_test As Integer
                                        ' i_test starts one below FixedRowCount, so the first
                                        ' visible non-node row counts as FixedRowCount. Example:
                                        ' with FixedRowCount 1 and iSeriesIndex 2, i_real is 3,
                                        ' and the loop turns it into the grid index of the third
                                        ' visible non-node data row, skipping hidden rows and
                                        ' group nodes. If fewer rows qualify, i_real keeps its
                                        ' starting value.
                                        i_test = 0 + QueryTableResult.FixedRowCount - 1
                                        'TOOLTIP
                                        Dim str_tooltip = ""
                                        ' Reading PointData needs series iSeriesIndex of group 0
                                        ' to contain position iStartPositionIndex. After a Pareto
                                        ' remap that position comes from Y3, and a position
                                        ' outside the series ends in the outer Catch with an empty
                                        ' tooltip.
                                        Dim pointGraph As PointF = cGroup1.ChartData.SeriesList(iSeriesIndex).PointData(iStartPositionIndex)
                                        Dim dval As Double = pointGraph.Y
                                        str_tooltip = cGroup1.ChartData.SeriesList(iSeriesIndex).Label
                                        ' Each "|" in the series label becomes five spaces and a
                                        ' line break, and five spaces come before the first line:
                                        ' "A|B" gives "     A     " then "B".
                                        str_tooltip = "     " & str_tooltip.Replace("|", "     " & vbCrLf)
                                        ' The local variable has the same name as its type. Member
                                        ' calls such as IsWatterFalls below go through this
                                        ' instance.
                                        Dim QueryGraph2DAllMember As QueryGraph2DAllMember = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember)
                                        ' Waterfall text is built from chart points rather than
                                        ' from the grid. No grid cell is looked up or scrolled for
                                        ' these charts.
                                        If (QueryGraph2DAllMember.IsWatterFalls) Then
                                            Dim ddeltavalue As Double = 0
                                            Dim dnextvalue As Double = 0

                                            ' Waterfall charts need at least four series in group
                                            ' 1. Series 2 gives Delta and series 3 gives Value.
                                            ' Series 1 and 2 of group 0 are read too, so they must
                                            ' have a point at this position.
                                            Dim pointFirst1 As PointF = cGroup2.ChartData.SeriesList(2).PointData(iStartPositionIndex)
                                            Dim pointFirst2 As PointF = cGroup2.ChartData.SeriesList(3).PointData(iStartPositionIndex)
                                            ddeltavalue = pointFirst1.Y
                                            dnextvalue = pointFirst2.Y
                                            Dim pointSecond1 As PointF = cGroup1.ChartData.SeriesList(1).PointData(iStartPositionIndex)
                                            Dim pointSecond2 As PointF = cGroup1.ChartData.SeriesList(2).PointData(iStartPositionIndex)
                                            Dim dvalsecond1 As Double = pointSecond1.Y
                                            Dim dvalsecond2 As Double = pointSecond2.Y


                                            ' The label goes through the same Replace again, but
                                            ' the first pass left no "|". This pass only adds a
                                            ' second five-space indent and a trailing line break:
                                            ' "North" becomes "     North" and then ten spaces,
                                            ' "North" and a line break.
                                            str_tooltip = "     " & str_tooltip.Replace("|", "     " & vbCrLf) & vbCrLf
                                            ' Example: a label "Q1" with next value 120 and delta
                                            ' -15 gives "          Q1", "Value     120" and "Delta
                                            ' -15", each followed by a line break. The numbers use
                                            ' Double.ToString in the current culture.
                                            str_tooltip = str_tooltip & "Value     " & dnextvalue.ToString & vbCrLf
                                            str_tooltip = str_tooltip & "Delta     " & ddeltavalue.ToString & vbCrLf

                                            ToolTipText = str_tooltip
                                            ' This Exit Select leaves the display-mode Select, so
                                            ' the waterfall text stays in ToolTipText until the
                                            ' group 0 probe runs.
                                            Exit Select
                                        Else
                                            ' Default column is the point position past the fixed
                                            ' columns. The ColumnsAxis search below may replace
                                            ' it.
                                            i_column = iStartPositionIndex + QueryTableResult.FixedColumnCount
                                            ' A MeasuresAxisPosition other than columns or rows
                                            ' matches neither case. i_column keeps this default,
                                            ' no cell is read and ToolTipText stays empty.
                                            Select Case QueryTableResult.MeasuresAxisPosition
                                                Case MeasuresAxisPositionEnum.ColumnsAxis
                                                    ' Rows are counted in Grid, but the index found here
                                                    ' reads QueryTableSource.GridQueryControl below, so
                                                    ' both must have the same row layout.
                                                    For i1 = QueryTableResult.FixedRowCount To Grid.Rows.Count - 1
                                                        If (Grid.Rows(i1).Visible) AndAlso Not (Grid.Rows(i1).IsNode) Then
                                                            i_test = i_test + 1
                                                            If (i_real = i_test) Then
                                                                i_real = i1
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                    ' These measure checks come after the row remap. An
                                                    ' empty measure collection leaves i_real remapped
                                                    ' but skips the cell lookup, so no text is produced.
                                                    If QueryTableResult.QueryMeasures Is Nothing Then Exit Select
                                                    If (QueryTableResult.QueryMeasures.Count <= 0) Then Exit Select
                                                    If (menuSelectedMeasure.Tag Is Nothing) Then
                                                        ' With measures on columns, each position spans one
                                                        ' column per measure. Example: 3 measures, 1 fixed
                                                        ' column and position 2 give column 7.
                                                        i_column = iStartPositionIndex * QueryTableResult.QueryMeasures.Count + (QueryTableResult.FixedColumnCount)
                                                    Else
                                                        If menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember) Then
                                                            ' GraphName is the caption searched for among the
                                                            ' grid's header members. The search runs only when
                                                            ' the name is non-empty.
                                                            strMeasureName = DirectCast(menuSelectedMeasure.Tag, QueryGraph2DAllMember).GraphName
                                                        Else
                                                            i_column = iStartPositionIndex * QueryTableResult.QueryMeasures.Count + (QueryTableResult.FixedColumnCount)
                                                            Exit Select
                                                        End If
                                                        ' An empty GraphName uses the
                                                        ' position-times-measure-count formula and skips the
                                                        ' header search.
                                                        If strMeasureName = "" Then
                                                            i_column = iStartPositionIndex * QueryTableResult.QueryMeasures.Count + (QueryTableResult.FixedColumnCount)
                                                        Else

                                                            i_row = iSeriesIndex + QueryTableResult.FixedRowCount
                                                            ' i_index counts matching header columns starting
                                                            ' from -1, so the first match becomes 0 and is
                                                            ' compared with the zero-based point position.
                                                            i_index = -1
                                                            ' Without a QueryTableSource or a GridQueryControl
                                                            ' no grid cell is read, and the region Select ends
                                                            ' with ToolTipText empty.
                                                            If (QueryTableSource IsNot Nothing) AndAlso (QueryTableResult IsNot Nothing) AndAlso (Not (QueryTableSource.GridQueryControl Is Nothing)) Then
                                                                'GetCellUserData
                                                                Dim myGrid = QueryTableSource.GridQueryControl
                                                                Dim cellUserTableCrossTab As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                                                                Dim oBindedQueryMeasure As QueryMeasure = Nothing
                                                                Dim bFounded As Boolean = False
                                                                ' Rows.Fixed is the number of fixed header rows in
                                                                ' the grid. With none there is no header to search,
                                                                ' and i_column keeps the value set above.
                                                                If (myGrid.Rows.Fixed > 0) Then
                                                                    ' Searches the header rows of the data columns for
                                                                    ' measure-level members captioned strMeasureName.
                                                                    ' The zero-based iStartPositionIndex-th match gives
                                                                    ' the column; with no match, i_column keeps point
                                                                    ' position plus FixedColumnCount.
                                                                    For i_col = QueryTableResult.FixedColumnCount To QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount - 1
                                                                        For i_loop = 0 To myGrid.Rows.Fixed - 1
                                                                            ' GetUserData returns the object stored with a
                                                                            ' header cell. Only one whose type is exactly an
                                                                            ' ADOMD Member is examined further, so captions and
                                                                            ' other user data are passed over.
                                                                            If (Not (myGrid.GetUserData(i_loop, i_col) Is Nothing)) AndAlso (myGrid.GetUserData(i_loop, i_col).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)) Then
                                                                                ' A member counts only if LevelName is exactly
                                                                                ' "[Measures].[MeasuresLevel]". String.Equals
                                                                                ' compares the caption ordinally and
                                                                                ' case-sensitively.
                                                                                If (CType(myGrid.GetUserData(i_loop, i_col), Microsoft.AnalysisServices.AdomdClient.Member).LevelName.Equals("[Measures].[MeasuresLevel]")) AndAlso (CType(myGrid.GetUserData(i_loop, i_col), Microsoft.AnalysisServices.AdomdClient.Member).Caption.Equals(strMeasureName)) Then
                                                                                    i_index = i_index + 1
                                                                                    If (i_index = iStartPositionIndex) Then
                                                                                        i_column = i_col
                                                                                        bFounded = True
                                                                                        Exit For
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        Next
                                                                        ' Exit For above leaves only the header-row loop, so
                                                                        ' bFounded is needed to end the column loop as well.
                                                                        If bFounded Then
                                                                            Exit For
                                                                        End If
                                                                    Next
                                                                End If
                                                                ' Only a cell whose user data is an ADOMD Cell gets
                                                                ' a tooltip. Headers and empty cells leave
                                                                ' ToolTipText empty.
                                                                If Not (myGrid.GetUserData(i_real, i_column) Is Nothing) AndAlso (myGrid.GetUserData(i_real, i_column).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)) Then
                                                                    cellUserTableCrossTab = CType(myGrid.GetUserData(i_real, i_column), Microsoft.AnalysisServices.AdomdClient.Cell)
                                                                End If
                                                                If Not (cellUserTableCrossTab Is Nothing) Then
                                                                    ' ShowCell scrolls the grid so that the cell behind
                                                                    ' the chart point becomes visible.
                                                                    myGrid.ShowCell(i_real, i_column)
                                                                    ' Pareto charts pass -1 as the row to GetToolTip,
                                                                    ' and other charts pass the grid row.
                                                                    If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsPareto) Then
                                                                        ToolTipText = QueryTableSource.GetToolTip(cellUserTableCrossTab, -1, i_column)
                                                                    Else
                                                                        ToolTipText = QueryTableSource.GetToolTip(cellUserTableCrossTab, i_real, i_column)
                                                                    End If
                                                                    ' Reading FormattedValue can throw. The message is
                                                                    ' appended to the tooltip here rather than reaching
                                                                    ' the outer Catch, which would clear it.
                                                                    Try
                                                                        ' FormattedValue is taken only when Value is not
                                                                        ' Nothing and the formatted text is non-empty. An
                                                                        ' empty cell leaves m_strCaption as it was.
                                                                        If (Not (cellUserTableCrossTab.Value Is Nothing)) AndAlso (cellUserTableCrossTab.FormattedValue <> "") Then
                                                                            m_strCaption = cellUserTableCrossTab.FormattedValue
                                                                        End If
                                                                    Catch ex As Exception
                                                                        ToolTipText = ToolTipText & vbCrLf & vbCrLf & ex.Message
                                                                    End Try
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                ' Row-axis lookups skip both the visible-row scan
                                                ' and the header search. The row comes from a
                                                ' formula or a GraphLabel, and the column keeps its
                                                ' position-plus-fixed-columns default.
                                                Case MeasuresAxisPositionEnum.RowsAxis
                                                    If QueryTableResult.QueryMeasures Is Nothing Then Exit Select
                                                    If QueryTableResult.QueryMeasures.Count <= 0 Then Exit Select
                                                    ' With measures on rows, each series spans one row
                                                    ' per measure. Example: 2 measures, 1 fixed row and
                                                    ' series 3 give row 7. A GraphLabel in the series
                                                    ' Tag overrides this with its Index.
                                                    i_real = (iSeriesIndex * QueryTableResult.QueryMeasures.Count) + QueryTableResult.FixedRowCount
                                                    Dim oGraphLabel As GraphLabel = Nothing
                                                    ' The series Tag must be exactly a GraphLabel. Any
                                                    ' other Tag, or none, keeps the computed row.
                                                    If (Not (GraphControl.ChartGroups.Item(0).ChartData.SeriesList(iSeriesIndex).Tag Is Nothing)) AndAlso (GraphControl.ChartGroups.Item(0).ChartData.SeriesList(iSeriesIndex).Tag.GetType Is GetType(GraphLabel)) Then
                                                        oGraphLabel = CType(GraphControl.ChartGroups.Item(0).ChartData.SeriesList(iSeriesIndex).Tag, GraphLabel)
                                                    End If
                                                    If Not (oGraphLabel Is Nothing) Then
                                                        ' GraphLabel.Index is used as a grid row just as it
                                                        ' stands, with no FixedRowCount added.
                                                        i_real = oGraphLabel.Index
                                                    End If
                                                    ' The cell read, ShowCell and GetToolTip steps below
                                                    ' match the column-axis case, with the row chosen
                                                    ' above.
                                                    If (Not (QueryTableSource Is Nothing)) AndAlso (Not (QueryTableResult Is Nothing)) AndAlso (Not (QueryTableSource.GridQueryControl Is Nothing)) Then
                                                        'GetCellUserData
                                                        Dim myGrid = QueryTableSource.GridQueryControl
                                                        Dim cellUserTableCrossTab As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                                                        Dim oBindedQueryMeasure As QueryMeasure = Nothing
                                                        ' i_column is still point position plus
                                                        ' FixedColumnCount here.
                                                        If Not (myGrid.GetUserData(i_real, i_column) Is Nothing) AndAlso (myGrid.GetUserData(i_real, i_column).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)) Then
                                                            cellUserTableCrossTab = CType(myGrid.GetUserData(i_real, i_column), Microsoft.AnalysisServices.AdomdClient.Cell)
                                                        End If
                                                        If Not (cellUserTableCrossTab Is Nothing) Then
                                                            ' As in the column-axis case, ShowCell scrolls the
                                                            ' grid before the text is built, so the grid moves
                                                            ' even if reading the formatted value fails.
                                                            myGrid.ShowCell(i_real, i_column)
                                                            If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsPareto) Then
                                                                ToolTipText = QueryTableSource.GetToolTip(cellUserTableCrossTab, -1, i_column)
                                                            Else
                                                                ToolTipText = QueryTableSource.GetToolTip(cellUserTableCrossTab, i_real, i_column)
                                                            End If
                                                            Try
                                                                If (Not (cellUserTableCrossTab.Value Is Nothing)) AndAlso (cellUserTableCrossTab.FormattedValue <> "") Then
                                                                    m_strCaption = cellUserTableCrossTab.FormattedValue
                                                                End If
                                                            Catch ex As Exception
                                                                ToolTipText = ToolTipText & vbCrLf & vbCrLf & ex.Message
                                                            End Try
                                                        End If
                                                    End If
                                            End Select
                                        End If

                                    ' ModeGraph reads QueryTableResult.DataArray instead of the
                                    ' grid control and never scrolls a grid. It skips every pair
                                    ' measure, whether or not its points are separate.
                                    Case DisplayModeEnum.ModeGraph
                                        If (bMeasuresAreSeries = True) Then Exit Select
                                        If ((CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsPairMeasure)) Then Exit Select
                                        If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IfStacked) Then Exit Select
                                        ' The defaults match the grid branch: i_real is the series
                                        ' plus the fixed rows and i_column is the position plus
                                        ' the fixed columns. The ColumnsAxis search below may
                                        ' replace both.
                                        i_real = iSeriesIndex + QueryTableResult.FixedRowCount
                                        i_column = iStartPositionIndex + QueryTableResult.FixedColumnCount
                                        Dim qgam As QueryGraph2DAllMember
                                        qgam = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember)
                                        ' Waterfall text here reads cGroup2 directly. This probe
                                        ' was entered only after CoordToDataIndex hit cGroup2, so
                                        ' cGroup2 is not Nothing at this point.
                                        If qgam.IsWatterFalls Then
                                            Dim ddeltavalue As Double = 0
                                            Dim dnextvalue As Double = 0
                                            Dim pointFirst1 As PointF = cGroup2.ChartData.SeriesList(2).PointData(iStartPositionIndex)
                                            Dim pointFirst2 As PointF = cGroup2.ChartData.SeriesList(3).PointData(iStartPositionIndex)
                                            ddeltavalue = pointFirst1.Y
                                            dnextvalue = pointFirst2.Y
                                            Dim pointSecond1 As PointF = cGroup1.ChartData.SeriesList(1).PointData(iStartPositionIndex)
                                            Dim pointSecond2 As PointF = cGroup1.ChartData.SeriesList(2).PointData(iStartPositionIndex)
                                            Dim dvalsecond1 As Double = pointSecond1.Y
                                            Dim dvalsecond2 As Double = pointSecond2.Y


                                            ' ToolTipText is still empty here, so the result has
                                            ' only the Value and Delta lines.
                                            ToolTipText = "     " & ToolTipText.Replace("|", "     " & vbCrLf) & vbCrLf
                                            ToolTipText = ToolTipText & "Value     " & dnextvalue.ToString & vbCrLf
                                            ToolTipText = ToolTipText & "Delta     " & ddeltavalue.ToString & vbCrLf

                                            ' Exit Select leaves the display-mode Select, so the
                                            ' DataArray read that follows the inner branch is
                                            ' skipped and the waterfall text is not replaced by a
                                            ' cell tooltip.
                                            Exit Select
                                        Else
                                            Dim i_test As Integer
                                            i_test = 0 + QueryTableResult.FixedRowCount - 1
                                            Select Case QueryTableResult.MeasuresAxisPosition
                                                Case MeasuresAxisPositionEnum.ColumnsAxis
                                                    For i1 = QueryTableResult.FixedRowCount To Grid.Rows.Count - 1
                                                        If (Grid.Rows(i1).Visible) AndAlso Not (Grid.Rows(i1).IsNode) Then
                                                            i_test = i_test + 1
                                                            If (i_real = i_test) Then
                                                                i_real = i1
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                    ' Exit Select here leaves only the axis Select. The
                                                    ' DataArray read below still runs with whatever row
                                                    ' and column have been set so far.
                                                    If QueryTableResult.QueryMeasures Is Nothing Then Exit Select
                                                    If (QueryTableResult.QueryMeasures.Count <= 0) Then Exit Select
                                                    If (menuSelectedMeasure.Tag Is Nothing) Then
                                                        ' A Tag of Nothing keeps the fixed-column offset in
                                                        ' this formula, unlike the empty-GraphName case
                                                        ' below.
                                                        i_column = iStartPositionIndex * QueryTableResult.QueryMeasures.Count + (QueryTableResult.FixedColumnCount)
                                                    Else
                                                        If menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember) Then
                                                            strMeasureName = DirectCast(menuSelectedMeasure.Tag, QueryGraph2DAllMember).GraphName
                                                        Else
                                                            i_column = iStartPositionIndex * QueryTableResult.QueryMeasures.Count + (QueryTableResult.FixedColumnCount)
                                                            Exit Select
                                                        End If
                                                        If strMeasureName = "" Then
                                                            ' With no measure name here, 3 measures and position
                                                            ' 2 give column 6.
                                                            i_column = iStartPositionIndex * QueryTableResult.QueryMeasures.Count
                                                        Else

                                                            i_row = iSeriesIndex + QueryTableResult.FixedRowCount
                                                            i_index = -1
                                                            ' Without a DataArray the search is skipped, but the
                                                            ' final DataArray read below then fails, and the
                                                            ' outer Catch clears the tooltip.
                                                            If Not (QueryTableResult.DataArray Is Nothing) Then
                                                                ' Scans every column of row i_row in DataArray,
                                                                ' counting cells whose CellMeasureCaption matches.
                                                                ' i_row is series index plus FixedRowCount, without
                                                                ' the visible-row remap. Every cell in the row must
                                                                ' be non-Nothing, because a Nothing cell throws and
                                                                ' the outer Catch clears the tooltip.
                                                                For i_loop = QueryTableResult.DataArray.GetLowerBound(1) To QueryTableResult.DataArray.GetUpperBound(1)
                                                                    qct = CType(QueryTableResult.DataArray.GetValue(i_row, i_loop), QueryTableCell)
                                                                    If qct.CellMeasureCaption = strMeasureName Then
                                                                        i_index = i_index + 1
                                                                        ' Example: matches at DataArray columns 3, 5 and 7
                                                                        ' with point position 2 select column 7, the third
                                                                        ' match.
                                                                        If (i_index = iStartPositionIndex) Then
                                                                            i_column = i_loop
                                                                            Exit For
                                                                        End If
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                    End If
                                                ' Row-axis ModeGraph only scales the row by the
                                                ' measure count. i_column keeps its default, and no
                                                ' GraphLabel override is applied here.
                                                Case MeasuresAxisPositionEnum.RowsAxis
                                                    If QueryTableResult.QueryMeasures Is Nothing Then Exit Select
                                                    If QueryTableResult.QueryMeasures.Count <= 0 Then Exit Select
                                                    i_real = (iSeriesIndex * QueryTableResult.QueryMeasures.Count) + QueryTableResult.FixedRowCount
                                            End Select
                                        End If
                                        ' DataArray is indexed (row, column) in grid coordinates,
                                        ' fixed rows and columns included. An index out of range
                                        ' throws, and the outer Catch clears the tooltip.
                                        qct = CType(QueryTableResult.DataArray.GetValue(i_real, i_column), QueryTableCell)
                                        ' A Nothing cell leaves ToolTipText empty and m_strCaption
                                        ' unchanged, so the tooltip is cleared at the end.
                                        If (Not (qct Is Nothing)) Then
                                            ' The caption is the original formatted value,
                                            ' followed after a blank line by any error
                                            ' description.
                                            If (Not (qct.FormattedValueOriginal Is Nothing)) Then
                                                m_strCaption = qct.FormattedValueOriginal.ToString
                                            End If
                                            If Not (qct.ErrorDescription = "") Then
                                                m_strCaption = m_strCaption & vbCrLf & vbCrLf & qct.ErrorDescription
                                            End If
                                            ' ShortTooltip becomes the base text. Each
                                            ' contribution block below adds a dashed separator, a
                                            ' title line and a percentage on separate lines.
                                            ToolTipText = qct.ShortTooltip
                                            ' Contribution lines are added only for numeric cells
                                            ' that already have a tooltip.
                                            If Not (ToolTipText = "") AndAlso (qct.IsNumericCell) Then

                                                ' Contribution in set is value / MeasureTotalSum *
                                                ' 100, e.g. 250 of 1000 gives 25.00%. The zero tests
                                                ' prevent division by zero and suppress 0% lines,
                                                ' and a filtered grid gets no percentage.
                                                If (Not (QueryTableResult.QueryMeasures.Item(qct.CellMeasure) Is Nothing)) AndAlso (QueryTableResult.IsGridFiltered = False) Then
                                                    If (QueryTableResult.QueryMeasures.Item(qct.CellMeasure).MeasureTotalSum <> 0) Then
                                                        ' CDbl throws on a value it cannot convert, which
                                                        ' ends in the outer Catch with an empty tooltip.
                                                        If (CDbl(qct.ValueOriginal) <> 0) Then
                                                            ToolTipText = ToolTipText & vbCrLf & "-----------------------------------" & vbCrLf
                                                            ToolTipText = ToolTipText & "Contribution In Set : " & vbCrLf
                                                            ' FormatNumber shows two decimals and a leading
                                                            ' zero, signs negatives with a minus rather than
                                                            ' parentheses, and groups digits, e.g. 0.5 gives
                                                            ' 0.50.
                                                            ToolTipText = ToolTipText & FormatNumber((CDbl(qct.ValueOriginal) / QueryTableResult.QueryMeasures.Item(qct.CellMeasure).MeasureTotalSum) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
                                                        End If
                                                    End If
                                                End If

                                                Dim bGetMeasureSum As Boolean = False
                                                Dim sumMeasureNumber As Double = 0
                                                ' bGetMeasureSum and sumMeasureNumber are read back
                                                ' after this call. The line is added only when the
                                                ' flag is set and the sum is nonzero.
                                                CubePlayerResultsTableSource.GetMeasureSum(qct, bGetMeasureSum, sumMeasureNumber)
                                                ' Unlike the set line, this test does not consult
                                                ' QueryMeasures. Example: a value of 40 with a sum
                                                ' of 160 from GetMeasureSum gives 25.00%.
                                                If (bGetMeasureSum) AndAlso (sumMeasureNumber <> 0) AndAlso (qct.IsNumericCell) AndAlso (QueryTableResult.IsGridFiltered = False) Then
                                                    If (CDbl(qct.ValueOriginal) <> 0) Then
                                                        ToolTipText = ToolTipText & vbCrLf & "-----------------------------------" & vbCrLf
                                                        ' Names the caption of the axis without measures:
                                                        ' the row caption when measures are on columns, the
                                                        ' column caption when they are on rows.
                                                        Select Case QueryTableResult.MeasuresAxisPosition
                                                            Case MeasuresAxisPositionEnum.ColumnsAxis
                                                                ToolTipText = ToolTipText & "Contribution of " & qct.RowCaption & " : " & vbCrLf
                                                            Case MeasuresAxisPositionEnum.RowsAxis
                                                                ToolTipText = ToolTipText & "Contribution of " & qct.ColumnCaption & " : " & vbCrLf
                                                            ' Any other axis position labels the line with the
                                                            ' row caption, as for ColumnsAxis.
                                                            Case Else
                                                                ToolTipText = ToolTipText & "Contribution of " & qct.RowCaption & " : " & vbCrLf
                                                        End Select
                                                        ToolTipText = ToolTipText & FormatNumber((CDbl(qct.ValueOriginal) / sumMeasureNumber) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
                                                    End If
                                                End If

                                                ' Both outputs are reset so that a sum from
                                                ' GetMeasureSum cannot carry into the series line.
                                                bGetMeasureSum = False
                                                sumMeasureNumber = 0
                                                ' GetMeasureSumbySeries fills the same two
                                                ' variables, which were just reset, so its line
                                                ' depends only on what this call reports.
                                                CubePlayerResultsTableSource.GetMeasureSumbySeries(qct, bGetMeasureSum, sumMeasureNumber)
                                                ' Contribution in series: a value of 30 with a
                                                ' series sum of 120 gives 25.00%.
                                                If (bGetMeasureSum) AndAlso (sumMeasureNumber <> 0) AndAlso (qct.IsNumericCell) Then
                                                    ' The filter test sits beside the value test here,
                                                    ' so for a filtered grid the flag and sum are still
                                                    ' fetched but no line is added.
                                                    If ((CDbl(qct.ValueOriginal) <> 0)) AndAlso (QueryTableResult.IsGridFiltered = False) Then
                                                        ToolTipText = ToolTipText & vbCrLf & "-----------------------------------" & vbCrLf
                                                        ToolTipText = ToolTipText & "Contribution In Series : " & vbCrLf
                                                        ToolTipText = ToolTipText & FormatNumber(((CDbl(qct.ValueOriginal) / sumMeasureNumber) * 100), 2, TriState.True, TriState.False, TriState.True) & "%"
                                                    End If
                                                End If

                                            End If
                                        End If

                                End Select

                            End If
                        End If
                        ' Group 0 is probed on every plot-area move, after the waterfall probe on
                        ' group 1. Where a branch below assigns ToolTipText, it replaces the text
                        ' the waterfall block built.
                        If cGroup1.CoordToDataIndex(e.X, e.Y, iSeries, iSeriesIndex, iStartPositionIndex, iEndPositionIndex) Then
                            ' The same hit rule as in the waterfall probe applies, with the
                            ' tolerance chosen from group 0's chart type.
                            If (iSeriesIndex >= 0) AndAlso ((iStartPositionIndex >= 0) _
                             AndAlso (iEndPositionIndex <= iMaxLevel)) Then
                                ' iDataIndex is overwritten by this probe, so the Pareto branch
                                ' below reads the position found in group 0, not the one from the
                                ' waterfall probe.
                                iDataIndex = iStartPositionIndex
                                If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsPareto) Then
                                    ' Example: Y3 values 3, 1 and 2 at positions 0, 1 and 2 send a
                                    ' hit on position 1 to position 0 and a hit on position 0 to
                                    ' position 2.
                                    iStartPositionIndex = CType(Chart2DControl.ChartGroups(0).ChartData.SeriesList(0).Y3(iStartPositionIndex), Integer) - 1
                                End If

                                If (Not (menuSelectedMeasure.Tag Is Nothing)) AndAlso (menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember)) Then
                                    If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsAllMeasure) Then
                                        bMeasuresAreSeries = True
                                    End If
                                End If
                                ' This display-mode Select has the same shape as the one in the
                                ' waterfall probe, but it checks standard-deviation charts before
                                ' waterfall ones.
                                Select Case mvarDisplayMode

                                    Case DisplayModeEnum.ModeGridAndGraph, DisplayModeEnum.ModeNone
                                        If (bMeasuresAreSeries = True) Then Exit Select
                                        If ((CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsPairMeasure) AndAlso (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).MeasurePairSeparatePoints = False)) Then Exit Select
                                        If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IfStacked) Then Exit Select
                                        i_real = iSeriesIndex + QueryTableResult.FixedRowCount
                                        Dim i_test As Integer
                                        i_test = 0 + QueryTableResult.FixedRowCount - 1
                                        'TOOLTIP
                                        Dim str_tooltip = ""
                                        ' The series label and point come from group 0 at the hit
                                        ' indices. For a Pareto chart the point position is the
                                        ' remapped one.
                                        Dim pointGraph As PointF = cGroup1.ChartData.SeriesList(iSeriesIndex).PointData(iStartPositionIndex)
                                        Dim dval As Double = pointGraph.Y
                                        str_tooltip = cGroup1.ChartData.SeriesList(iSeriesIndex).Label
                                        str_tooltip = "     " & str_tooltip.Replace("|", "     " & vbCrLf)
                                        Dim QueryGraph2DAllMember As QueryGraph2DAllMember = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember)
                                        ' Standard-deviation charts need series 0, 1 and 2 in
                                        ' group 0, each with a point at iStartPositionIndex.
                                        If (QueryGraph2DAllMember.IsStDev) Then
                                            Dim dvalLowerBound As Double = 0
                                            Dim dvalUpperBound As Double = 0
                                            Dim dvalValue As Double = 0

                                            Dim pointLower As PointF = cGroup1.ChartData.SeriesList(0).PointData(iStartPositionIndex)
                                            Dim pointUpper As PointF = cGroup1.ChartData.SeriesList(1).PointData(iStartPositionIndex)
                                            Dim pointValue As PointF = cGroup1.ChartData.SeriesList(2).PointData(iStartPositionIndex)

                                            dvalLowerBound = pointLower.Y
                                            dvalUpperBound = pointUpper.Y
                                            dvalValue = pointValue.Y

                                            str_tooltip = "     " & str_tooltip.Replace("|", "     " & vbCrLf) & vbCrLf
                                            ' Example: lower 10, upper 30 and value 20 print "+
                                            ' StDev:     20", then "             10", then "-
                                            ' StDev:     30", after the twice-indented label.
                                            str_tooltip = str_tooltip & "+ StDev:     " & dvalValue.ToString & vbCrLf
                                            str_tooltip = str_tooltip & "             " & dvalLowerBound.ToString & vbCrLf
                                            str_tooltip = str_tooltip & "- StDev:     " & dvalUpperBound.ToString & vbCrLf

                                            ToolTipText = str_tooltip
                                            ' Exit Select leaves the display-mode Select. A
                                            ' standard-deviation tooltip skips the grid lookup but
                                            ' still passes the all-measure, pair and stacked
                                            ' checks below, which can replace it.
                                            Exit Select
                                        Else
                                            ' Waterfall charts in this pass read group 1 through
                                            ' cGroup2. For a one-group chart cGroup2 is Nothing,
                                            ' and the outer Catch clears the tooltip.
                                            If (QueryGraph2DAllMember.IsWatterFalls) Then
                                                Dim ddeltavalue As Double = 0
                                                Dim dnextvalue As Double = 0
                                                Dim pointFirst1 As PointF = cGroup2.ChartData.SeriesList(2).PointData(iStartPositionIndex)
                                                Dim pointFirst2 As PointF = cGroup2.ChartData.SeriesList(3).PointData(iStartPositionIndex)
                                                ddeltavalue = pointFirst1.Y
                                                dnextvalue = pointFirst2.Y
                                                Dim pointSecond1 As PointF = cGroup1.ChartData.SeriesList(1).PointData(iStartPositionIndex)
                                                Dim pointSecond2 As PointF = cGroup1.ChartData.SeriesList(2).PointData(iStartPositionIndex)
                                                Dim dvalsecond1 As Double = pointSecond1.Y
                                                Dim dvalsecond2 As Double = pointSecond2.Y


                                                str_tooltip = "     " & str_tooltip.Replace("|", "     " & vbCrLf) & vbCrLf
                                                str_tooltip = str_tooltip & "Value     " & dnextvalue.ToString & vbCrLf
                                                str_tooltip = str_tooltip & "Delta     " & ddeltavalue.ToString & vbCrLf

                                                ToolTipText = str_tooltip
                                                Exit Select
                                            Else
                                                i_column = iStartPositionIndex + QueryTableResult.FixedColumnCount
                                                Select Case QueryTableResult.MeasuresAxisPosition

                                                    ' The column-axis grid lookup below matches the one
                                                    ' in the waterfall probe: the visible-row remap,
                                                    ' then the caption search in the header rows, then
                                                    ' the cell read.
                                                    Case MeasuresAxisPositionEnum.ColumnsAxis
                                                        For i1 = QueryTableResult.FixedRowCount To Grid.Rows.Count - 1
                                                            If (Grid.Rows(i1).Visible) AndAlso Not (Grid.Rows(i1).IsNode) Then
                                                                i_test = i_test + 1
                                                                If (i_real = i_test) Then
                                                                    i_real = i1
                                                                    Exit For
                                                                End If
                                                            End If
                                                        Next
                                                        If QueryTableResult.QueryMeasures Is Nothing Then Exit Select
                                                        If (QueryTableResult.QueryMeasures.Count <= 0) Then Exit Select
                                                        If (menuSelectedMeasure.Tag Is Nothing) Then
                                                            i_column = iStartPositionIndex * QueryTableResult.QueryMeasures.Count + (QueryTableResult.FixedColumnCount)
                                                        Else
                                                            If menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember) Then
                                                                strMeasureName = DirectCast(menuSelectedMeasure.Tag, QueryGraph2DAllMember).GraphName
                                                            Else
                                                                i_column = iStartPositionIndex * QueryTableResult.QueryMeasures.Count + (QueryTableResult.FixedColumnCount)
                                                                Exit Select
                                                            End If
                                                            If strMeasureName = "" Then
                                                                ' A Tag of another type or an empty GraphName falls
                                                                ' back to the fixed-column formula. Example: 2
                                                                ' measures, 1 fixed column and position 3 give
                                                                ' column 7.
                                                                i_column = iStartPositionIndex * QueryTableResult.QueryMeasures.Count + (QueryTableResult.FixedColumnCount)
                                                            Else
                                                                i_row = iSeriesIndex + QueryTableResult.FixedRowCount
                                                                i_index = -1

                                                                If (QueryTableSource IsNot Nothing) AndAlso (QueryTableResult IsNot Nothing) AndAlso (Not (QueryTableSource.GridQueryControl Is Nothing)) Then
                                                                    'GetCellUserData
                                                                    Dim myGrid = QueryTableSource.GridQueryControl
                                                                    Dim cellUserTableCrossTab As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                                                                    Dim oBindedQueryMeasure As QueryMeasure = Nothing
                                                                    Dim bFounded As Boolean = False
                                                                    If (myGrid.Rows.Fixed > 0) Then
                                                                        For i_col = QueryTableResult.FixedColumnCount To QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount - 1
                                                                            For i_loop = 0 To myGrid.Rows.Fixed - 1
                                                                                ' Only header cells whose user data is exactly an
                                                                                ' ADOMD Member with the measures level name and the
                                                                                ' searched caption count as matches.
                                                                                If (Not (myGrid.GetUserData(i_loop, i_col) Is Nothing)) AndAlso (myGrid.GetUserData(i_loop, i_col).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)) Then
                                                                                    If (CType(myGrid.GetUserData(i_loop, i_col), Microsoft.AnalysisServices.AdomdClient.Member).LevelName.Equals("[Measures].[MeasuresLevel]")) AndAlso (CType(myGrid.GetUserData(i_loop, i_col), Microsoft.AnalysisServices.AdomdClient.Member).Caption.Equals(strMeasureName)) Then
                                                                                        i_index = i_index + 1
                                                                                        If (i_index = iStartPositionIndex) Then
                                                                                            i_column = i_col
                                                                                            bFounded = True
                                                                                            Exit For
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            Next
                                                                            If bFounded Then
                                                                                Exit For
                                                                            End If
                                                                        Next
                                                                    End If
                                                                    If Not (myGrid.GetUserData(i_real, i_column) Is Nothing) AndAlso (myGrid.GetUserData(i_real, i_column).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)) Then
                                                                        cellUserTableCrossTab = CType(myGrid.GetUserData(i_real, i_column), Microsoft.AnalysisServices.AdomdClient.Cell)
                                                                    End If
                                                                    If Not (cellUserTableCrossTab Is Nothing) Then
                                                                        ' ShowCell runs before GetToolTip, so the grid
                                                                        ' scrolls even if building the text later throws and
                                                                        ' the tooltip is cleared.
                                                                        myGrid.ShowCell(i_real, i_column)
                                                                        If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsPareto) Then
                                                                            ToolTipText = QueryTableSource.GetToolTip(cellUserTableCrossTab, -1, i_column)
                                                                        Else
                                                                            ToolTipText = QueryTableSource.GetToolTip(cellUserTableCrossTab, i_real, i_column)
                                                                        End If
                                                                        Try
                                                                            If (Not (cellUserTableCrossTab.Value Is Nothing)) AndAlso (cellUserTableCrossTab.FormattedValue <> "") Then
                                                                                m_strCaption = cellUserTableCrossTab.FormattedValue
                                                                            End If
                                                                        Catch ex As Exception
                                                                            ToolTipText = ToolTipText & vbCrLf & vbCrLf & ex.Message
                                                                        End Try
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    Case MeasuresAxisPositionEnum.RowsAxis
                                                        If QueryTableResult.QueryMeasures Is Nothing Then Exit Select
                                                        If QueryTableResult.QueryMeasures.Count <= 0 Then Exit Select
                                                        ' Example: 3 measures, 2 fixed rows and series 1
                                                        ' give row 5, unless the series Tag carries a
                                                        ' GraphLabel whose Index is used instead.
                                                        i_real = (iSeriesIndex * QueryTableResult.QueryMeasures.Count) + QueryTableResult.FixedRowCount
                                                        Dim oGraphLabel As GraphLabel = Nothing
                                                        If (Not (GraphControl.ChartGroups.Item(0).ChartData.SeriesList(iSeriesIndex).Tag Is Nothing)) AndAlso (GraphControl.ChartGroups.Item(0).ChartData.SeriesList(iSeriesIndex).Tag.GetType Is GetType(GraphLabel)) Then
                                                            oGraphLabel = CType(GraphControl.ChartGroups.Item(0).ChartData.SeriesList(iSeriesIndex).Tag, GraphLabel)
                                                        End If
                                                        If Not (oGraphLabel Is Nothing) Then
                                                            i_real = oGraphLabel.Index
                                                        End If
                                                        If (Not (QueryTableSource Is Nothing)) AndAlso (Not (QueryTableResult Is Nothing)) AndAlso (Not (QueryTableSource.GridQueryControl Is Nothing)) Then
                                                            'GetCellUserData
                                                            Dim myGrid = QueryTableSource.GridQueryControl
                                                            Dim cellUserTableCrossTab As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                                                            Dim oBindedQueryMeasure As QueryMeasure = Nothing
                                                            If Not (myGrid.GetUserData(i_real, i_column) Is Nothing) AndAlso (myGrid.GetUserData(i_real, i_column).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)) Then
                                                                cellUserTableCrossTab = CType(myGrid.GetUserData(i_real, i_column), Microsoft.AnalysisServices.AdomdClient.Cell)
                                                            End If
                                                            If Not (cellUserTableCrossTab Is Nothing) Then
                                                                ' Row-axis cells are scrolled into view just as
                                                                ' column-axis ones are, at the row from the formula
                                                                ' or the GraphLabel.
                                                                myGrid.ShowCell(i_real, i_column)
                                                                If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsPareto) Then
                                                                    ToolTipText = QueryTableSource.GetToolTip(cellUserTableCrossTab, -1, i_column)
                                                                Else
                                                                    ToolTipText = QueryTableSource.GetToolTip(cellUserTableCrossTab, i_real, i_column)
                                                                End If
                                                                Try
                                                                    If (Not (cellUserTableCrossTab.Value Is Nothing)) AndAlso (cellUserTableCrossTab.FormattedValue <> "") Then
                                                                        m_strCaption = cellUserTableCrossTab.FormattedValue
                                                                    End If
                                                                Catch ex As Exception
                                                                    ToolTipText = ToolTipText & vbCrLf & vbCrLf & ex.Message
                                                                End Try
                                                            End If
                                                        End If

                                                End Select
                                            End If
                                        End If

                                    Case DisplayModeEnum.ModeGraph
                                        If (bMeasuresAreSeries = True) Then Exit Select
                                        If ((CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsPairMeasure)) Then Exit Select
                                        If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IfStacked) Then Exit Select
                                        ' These defaults are read from DataArray after the branch,
                                        ' unless the standard-deviation case exits first.
                                        i_real = iSeriesIndex + QueryTableResult.FixedRowCount
                                        i_column = iStartPositionIndex + QueryTableResult.FixedColumnCount
                                        Dim qgam As QueryGraph2DAllMember
                                        qgam = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember)
                                        ' In this pass ModeGraph has no waterfall branch, so
                                        ' waterfall charts go through the DataArray lookup below.
                                        If qgam.IsStDev Then
                                            Dim strStDev As String = ""
                                            Dim pointLowerBound As PointF = cGroup1.ChartData.SeriesList(0).PointData(iStartPositionIndex)
                                            Dim pointUpperBound As PointF = cGroup1.ChartData.SeriesList(1).PointData(iStartPositionIndex)
                                            Dim pointValue As PointF = cGroup1.ChartData.SeriesList(2).PointData(iStartPositionIndex)
                                            Dim dvalLowerBound As Double = pointLowerBound.Y
                                            Dim dvalUpperBound As Double = pointUpperBound.Y
                                            Dim dvalValue As Double = pointValue.Y
                                            ' strStDev starts empty, so only the three values
                                            ' appear, with no series label.
                                            strStDev = "     " & strStDev.Replace("|", "     " & vbCrLf) & vbCrLf
                                            strStDev = strStDev & "+ StDev:     " & dvalValue.ToString & vbCrLf
                                            strStDev = strStDev & "             " & dvalLowerBound.ToString & vbCrLf
                                            strStDev = strStDev & "- StDev:     " & dvalUpperBound.ToString & vbCrLf
                                            ToolTipText = strStDev
                                            Exit Select
                                        Else
                                            ' The axis lookup here is the one used in the
                                            ' waterfall probe's ModeGraph branch, with i_test
                                            ' declared inside the ColumnsAxis case.
                                            Select Case QueryTableResult.MeasuresAxisPosition
                                                Case MeasuresAxisPositionEnum.ColumnsAxis
                                                    Dim i_test As Integer
                                                    i_test = 0 + QueryTableResult.FixedRowCount - 1
                                                    For i1 = QueryTableResult.FixedRowCount To Grid.Rows.Count - 1
                                                        If (Grid.Rows(i1).Visible) AndAlso Not (Grid.Rows(i1).IsNode) Then
                                                            i_test = i_test + 1
                                                            If (i_real = i_test) Then
                                                                i_real = i1
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                    If QueryTableResult.QueryMeasures Is Nothing Then Exit Select
                                                    If (QueryTableResult.QueryMeasures.Count <= 0) Then Exit Select
                                                    If (menuSelectedMeasure.Tag Is Nothing) Then
                                                        i_column = iStartPositionIndex * QueryTableResult.QueryMeasures.Count + (QueryTableResult.FixedColumnCount)
                                                    Else
                                                        If menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember) Then
                                                            strMeasureName = DirectCast(menuSelectedMeasure.Tag, QueryGraph2DAllMember).GraphName
                                                        Else
                                                            i_column = iStartPositionIndex * QueryTableResult.QueryMeasures.Count + (QueryTableResult.FixedColumnCount)
                                                            Exit Select
                                                        End If
                                                        If strMeasureName = "" Then
                                                            ' As in the waterfall probe, an empty GraphName
                                                            ' gives the position times the measure count with no
                                                            ' fixed-column offset.
                                                            i_column = iStartPositionIndex * QueryTableResult.QueryMeasures.Count
                                                        Else

                                                            i_row = iSeriesIndex + QueryTableResult.FixedRowCount
                                                            i_index = -1
                                                            If Not (QueryTableResult.DataArray Is Nothing) Then
                                                                ' Every column of DataArray is scanned, fixed
                                                                ' columns included. A cell in a fixed column counts
                                                                ' as a match if its CellMeasureCaption equals the
                                                                ' name.
                                                                For i_loop = QueryTableResult.DataArray.GetLowerBound(1) To QueryTableResult.DataArray.GetUpperBound(1)
                                                                    qct = CType(QueryTableResult.DataArray.GetValue(i_row, i_loop), QueryTableCell)
                                                                    If qct.CellMeasureCaption = strMeasureName Then
                                                                        i_index = i_index + 1
                                                                        If (i_index = iStartPositionIndex) Then
                                                                            i_column = i_loop
                                                                            Exit For
                                                                        End If
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                    End If
                                                Case MeasuresAxisPositionEnum.RowsAxis
                                                    If QueryTableResult.QueryMeasures Is Nothing Then Exit Select
                                                    If QueryTableResult.QueryMeasures.Count <= 0 Then Exit Select
                                                    ' Example: 4 measures, 1 fixed row and series 2 give
                                                    ' DataArray row 9, with the column still at position
                                                    ' plus fixed columns.
                                                    i_real = (iSeriesIndex * QueryTableResult.QueryMeasures.Count) + QueryTableResult.FixedRowCount
                                            End Select
                                        End If
                                        ' The final read uses whatever i_real and i_column the
                                        ' branch left. A position outside DataArray's bounds ends
                                        ' in the outer Catch with an empty tooltip.
                                        qct = CType(QueryTableResult.DataArray.GetValue(i_real, i_column), QueryTableCell)
                                        If (Not (qct Is Nothing)) Then
                                            If (Not (qct.FormattedValueOriginal Is Nothing)) Then
                                                m_strCaption = qct.FormattedValueOriginal.ToString
                                            End If
                                            If Not (qct.ErrorDescription = "") Then
                                                m_strCaption = m_strCaption & vbCrLf & vbCrLf & qct.ErrorDescription
                                            End If
                                            ' From here on, the caption, the error text and the
                                            ' contribution lines are built as in the waterfall
                                            ' probe's ModeGraph branch.
                                            ToolTipText = qct.ShortTooltip
                                            If Not (ToolTipText = "") AndAlso (qct.IsNumericCell) Then

                                                If (Not (QueryTableResult.QueryMeasures.Item(qct.CellMeasure) Is Nothing)) AndAlso (QueryTableResult.IsGridFiltered = False) Then
                                                    If (QueryTableResult.QueryMeasures.Item(qct.CellMeasure).MeasureTotalSum <> 0) Then
                                                        If (CDbl(qct.ValueOriginal) <> 0) Then
                                                            ToolTipText = ToolTipText & vbCrLf & "-----------------------------------" & vbCrLf
                                                            ToolTipText = ToolTipText & "Contribution In Set : " & vbCrLf
                                                            ' Example: a value of -50 with MeasureTotalSum 200
                                                            ' gives "-25.00%", with a minus sign rather than
                                                            ' parentheses.
                                                            ToolTipText = ToolTipText & FormatNumber((CDbl(qct.ValueOriginal) / QueryTableResult.QueryMeasures.Item(qct.CellMeasure).MeasureTotalSum) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
                                                        End If
                                                    End If
                                                End If

                                                Dim bGetMeasureSum As Boolean = False
                                                Dim sumMeasureNumber As Double = 0
                                                ' GetMeasureSum reports through its last two
                                                ' arguments. The flag and the sum are read only
                                                ' after the call returns.
                                                CubePlayerResultsTableSource.GetMeasureSum(qct, bGetMeasureSum, sumMeasureNumber)
                                                If (bGetMeasureSum) AndAlso (sumMeasureNumber <> 0) AndAlso (qct.IsNumericCell) AndAlso (QueryTableResult.IsGridFiltered = False) Then
                                                    If (CDbl(qct.ValueOriginal) <> 0) Then
                                                        ToolTipText = ToolTipText & vbCrLf & "-----------------------------------" & vbCrLf
                                                        Select Case QueryTableResult.MeasuresAxisPosition

                                                            Case MeasuresAxisPositionEnum.ColumnsAxis
                                                                ToolTipText = ToolTipText & "Contribution of " & qct.RowCaption & " : " & vbCrLf

                                                            Case MeasuresAxisPositionEnum.RowsAxis
                                                                ToolTipText = ToolTipText & "Contribution of " & qct.ColumnCaption & " : " & vbCrLf

                                                            Case Else
                                                                ToolTipText = ToolTipText & "Contribution of " & qct.RowCaption & " : " & vbCrLf

                                                        End Select

                                                        ' Example: a value of 75 with a sum of 300 gives
                                                        ' 25.00%, and the title names the row or column
                                                        ' caption chosen above.
                                                        ToolTipText = ToolTipText & FormatNumber((CDbl(qct.ValueOriginal) / sumMeasureNumber) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
                                                    End If
                                                End If

                                                bGetMeasureSum = False
                                                sumMeasureNumber = 0
                                                CubePlayerResultsTableSource.GetMeasureSumbySeries(qct, bGetMeasureSum, sumMeasureNumber)
                                                If (bGetMeasureSum) AndAlso (sumMeasureNumber <> 0) AndAlso (qct.IsNumericCell) Then
                                                    If ((CDbl(qct.ValueOriginal) <> 0)) AndAlso (QueryTableResult.IsGridFiltered = False) Then
                                                        ToolTipText = ToolTipText & vbCrLf & "-----------------------------------" & vbCrLf
                                                        ToolTipText = ToolTipText & "Contribution In Series : " & vbCrLf
                                                        ' Example: a value of 1500 with a series sum of 2000
                                                        ' gives 75.00%. Values of a thousand or more are
                                                        ' shown with digit grouping.
                                                        ToolTipText = ToolTipText & FormatNumber((CDbl(qct.ValueOriginal) / sumMeasureNumber) * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
                                                    End If
                                                End If

                                            End If
                                        End If

                                End Select
                                ' When all measures are plotted, the series index is the measure
                                ' index and the point index is the group index. The tooltip comes
                                ' from the GroupSetter keyed by that group and that measure's
                                ' name. This block runs only in the group 0 pass, and any failed
                                ' check leaves the cleared text empty.
                                If (bMeasuresAreSeries = True) Then
                                    ' Unlike the display-mode branches, i_real and i_column here
                                    ' are plain chart indices, the series number and the point
                                    ' position, with no fixed-row or fixed-column offset.
                                    i_real = iSeriesIndex
                                    i_column = iStartPositionIndex
                                    ToolTipText = ""
                                    ' Both bounds must hold before QueryMeasures.Item(i_real) is
                                    ' read below.
                                    If i_real < 0 Then Exit Select
                                    ' The measure collection is read through
                                    ' CubePlayerResultsTableSource.QueryTableResult here, rather
                                    ' than through the QueryTableResult used by the display-mode
                                    ' branches.
                                    If i_real >= CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Count Then Exit Select
                                    Dim QueryGraph2DAllMember As QueryGraph2DAllMember = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember)
                                    Dim oGroupSetter As GroupSetter = Nothing
                                    ' Each Exit Select in this block leaves the region Select
                                    ' itself. A failed check skips the pair, Pareto and stacked
                                    ' handling below and sends the cleared text straight to the
                                    ' final comparison.
                                    If QueryGraph2DAllMember.Groups Is Nothing Then Exit Select
                                    If QueryGraph2DAllMember.Groups.Count <= 0 Then Exit Select
                                    If QueryGraph2DAllMember.GroupSetters Is Nothing Then Exit Select
                                    If QueryGraph2DAllMember.GroupSetters.Count <= 0 Then Exit Select
                                    If i_column < 0 Then Exit Select
                                    If i_column >= QueryGraph2DAllMember.Groups.Count Then Exit Select
                                    ' Example: a hit on series 1, point 2 looks up the setter for
                                    ' Groups.Item(2) and the MeasureName of QueryMeasures.Item(1).
                                    If Not QueryGraph2DAllMember.GroupSetters.Item(QueryGraph2DAllMember.Groups.Item(i_column), CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Item(i_real).MeasureName) Is Nothing Then
                                        oGroupSetter = QueryGraph2DAllMember.GroupSetters.Item(QueryGraph2DAllMember.Groups.Item(i_column), CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Item(i_real).MeasureName)
                                    End If
                                    If oGroupSetter Is Nothing Then Exit Select
                                    ' ToolTipText was cleared above, so the result is just the
                                    ' setter's ShortTooltip, unless the pair or Pareto block below
                                    ' replaces it.
                                    ToolTipText = ToolTipText & oGroupSetter.ShortTooltip
                                    m_strCaption = oGroupSetter.Caption
                                End If
                                ' Pair and Pareto charts are handled here even if a display-mode
                                ' branch above already built text. Every sub-branch clears
                                ' ToolTipText before building its own.
                                If ((CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsPairMeasure = True) _
                                 Or (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsPareto = True)) Then
                                    Dim QueryGraph2DAllMember As QueryGraph2DAllMember = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember)
                                    Dim oGroupSetter As GroupSetter = Nothing
                                    ' Branch order decides the layout: scatter first, then
                                    ' measure-as-label, then Pareto, then separate-point pairs,
                                    ' and any other pair chart last.
                                    If (QueryGraph2DAllMember.IsItScatter) Then
                                        i_real = iSeriesIndex
                                        i_column = iStartPositionIndex
                                        ToolTipText = ""
                                        ' Scatter checks only the lower bound of the series index,
                                        ' because the setter key uses Measure1index rather than
                                        ' the series number.
                                        If i_real < 0 Then Exit Select
                                        If QueryGraph2DAllMember.Groups Is Nothing Then Exit Select
                                        If QueryGraph2DAllMember.Groups.Count <= 0 Then Exit Select
                                        If QueryGraph2DAllMember.GroupSetters Is Nothing Then Exit Select
                                        If QueryGraph2DAllMember.GroupSetters.Count <= 0 Then Exit Select
                                        If i_column < 0 Then Exit Select
                                        If i_column >= QueryGraph2DAllMember.Groups.Count Then Exit Select
                                        ' Scatter setters are keyed by the group at the point
                                        ' position and by the name of the measure at
                                        ' Measure1index.
                                        If Not QueryGraph2DAllMember.GroupSetters.Item(QueryGraph2DAllMember.Groups.Item(i_column), CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Item(CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).Measure1index).MeasureName) Is Nothing Then
                                            oGroupSetter = QueryGraph2DAllMember.GroupSetters.Item(QueryGraph2DAllMember.Groups.Item(i_column), CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Item(CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).Measure1index).MeasureName)
                                        End If
                                        If oGroupSetter Is Nothing Then Exit Select
                                        Dim pointground As PointF = cGroup1.ChartData.SeriesList(iSeriesIndex).PointData(iStartPositionIndex)
                                        ' A scatter point's X is measure 1 and its Y is measure 2,
                                        ' and each is printed with its own format string.
                                        Dim dvalarrivometer As Double = pointground.X
                                        Dim dvaluemember As Double = pointground.Y
                                        ' Example: setter caption "Group A", series label "Store
                                        ' A", captions "Sales" and "Cost" and format "0.0" give
                                        ' "Group A", "Store A", a blank line, "Sales", "
                                        ' 1200.0", "Cost", "     950.0", each line ending in a
                                        ' line break.
                                        ToolTipText = ToolTipText & oGroupSetter.Caption
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & Chart2DControl.ChartGroups(0).ChartData.SeriesList(iSeriesIndex).Label
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & vbCrLf
                                        ' QueryMeasuresInMDX is looked up by unique measure name,
                                        ' so it must hold both Measure1UniqueName and
                                        ' Measure2UniqueName for the captions to be read.
                                        ToolTipText = ToolTipText & QueryGraph2DAllMember.QueryMeasuresInMDX.Item(QueryGraph2DAllMember.Measure1UniqueName).MeasureCaption
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & "     " & dvalarrivometer.ToString(QueryGraph2DAllMember.Measure1Format)
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & QueryGraph2DAllMember.QueryMeasuresInMDX.Item(QueryGraph2DAllMember.Measure2UniqueName).MeasureCaption
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & "     " & dvaluemember.ToString(QueryGraph2DAllMember.Measure2Format)
                                        ToolTipText = ToolTipText & vbCrLf
                                        m_strCaption = oGroupSetter.Caption
                                    ElseIf QueryGraph2DAllMember.IsMeasureAsLabel Then
                                        i_real = iSeriesIndex
                                        i_column = iStartPositionIndex
                                        ToolTipText = ""
                                        If i_real < 0 Then Exit Select
                                        If QueryGraph2DAllMember.Groups Is Nothing Then Exit Select
                                        If QueryGraph2DAllMember.Groups.Count <= 0 Then Exit Select
                                        If QueryGraph2DAllMember.GroupSetters Is Nothing Then Exit Select
                                        If QueryGraph2DAllMember.GroupSetters.Count <= 0 Then Exit Select
                                        If i_column < 0 Then Exit Select
                                        If i_column >= QueryGraph2DAllMember.Groups.Count Then Exit Select
                                        If Not QueryGraph2DAllMember.GroupSetters.Item(QueryGraph2DAllMember.Groups.Item(i_column), CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Item(CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).Measure1index).MeasureName) Is Nothing Then
                                            oGroupSetter = QueryGraph2DAllMember.GroupSetters.Item(QueryGraph2DAllMember.Groups.Item(i_column), CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Item(CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).Measure1index).MeasureName)
                                        End If
                                        If oGroupSetter Is Nothing Then Exit Select
                                        Dim pointground As PointF = cGroup1.ChartData.SeriesList(iSeriesIndex).PointData(iStartPositionIndex)
                                        Dim dvalarrivometer As Double = pointground.X
                                        Dim dvaluemember As Double = pointground.Y
                                        ' The measure 2 sum comes from series 0 of chart group 1
                                        ' at the same position, so that group must have a point
                                        ' there.
                                        Dim pointnext2 As PointF = graph.ChartGroups(1).ChartData.SeriesList(0).PointData(iStartPositionIndex)
                                        Dim dvaltimemeter As Double = pointnext2.Y
                                        ToolTipText = ToolTipText & oGroupSetter.Caption
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & Chart2DControl.ChartGroups(0).ChartData.SeriesList(iSeriesIndex).Label
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & QueryGraph2DAllMember.QueryMeasuresInMDX.Item(QueryGraph2DAllMember.Measure1UniqueName).MeasureCaption
                                        ToolTipText = ToolTipText & vbCrLf
                                        ' Measure 1 appears twice, both times in Measure1Format:
                                        ' first the point's X in parentheses, then its Y on the
                                        ' next line.
                                        ToolTipText = ToolTipText & "     (" & dvalarrivometer.ToString(QueryGraph2DAllMember.Measure1Format) & ")"
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & "     " & dvaluemember.ToString(QueryGraph2DAllMember.Measure1Format)
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & QueryGraph2DAllMember.QueryMeasuresInMDX.Item(QueryGraph2DAllMember.Measure2UniqueName).MeasureCaption
                                        ' The third value, taken from chart group 1, is labelled
                                        ' with measure 2's caption followed by " SUM" and printed
                                        ' in Measure2Format.
                                        ToolTipText = ToolTipText & " SUM"
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & "     " & dvaltimemeter.ToString(QueryGraph2DAllMember.Measure2Format)
                                        ToolTipText = ToolTipText & vbCrLf
                                        m_strCaption = oGroupSetter.Caption
                                    ElseIf (QueryGraph2DAllMember.IsPareto = True) Then

                                        ' Pareto reads no GroupSetter or measure, so none of those
                                        ' collections is checked here. Only the two sign tests can
                                        ' end this branch early.
                                        i_real = iSeriesIndex
                                        i_column = iStartPositionIndex
                                        ToolTipText = ""
                                        If i_real < 0 Then Exit Select
                                        If i_column < 0 Then Exit Select
                                        ' Pareto reads chart points by iDataIndex, the position
                                        ' kept before the Y3 remap. i_column holds the remapped
                                        ' position and only guards against a negative value.
                                        Dim pointlinea As PointF = cGroup1.ChartData.SeriesList(iSeriesIndex).PointData(iDataIndex)
                                        ' Example: a group 0 point with X 3 and Y 45.5 and a group
                                        ' 1 value of 80, with format "0.0", give a blank line, the
                                        ' label, a blank line, "     (3.0)", "     45.5" and "
                                        ' 80.0".
                                        Dim dvalporcentaje As Double = pointlinea.X
                                        Dim dvalbarratorta As Double = pointlinea.Y
                                        Dim pointnext2 As PointF = graph.ChartGroups(1).ChartData.SeriesList(0).PointData(iDataIndex)
                                        Dim dvalmejorabarra As Double = pointnext2.Y
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & Chart2DControl.ChartGroups(0).ChartData.SeriesList(iSeriesIndex).Label
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & vbCrLf
                                        ' All three Pareto values use MeasureFormatToUse, not the
                                        ' per-measure formats of the pair branches.
                                        ToolTipText = ToolTipText & "     (" & dvalporcentaje.ToString(QueryGraph2DAllMember.MeasureFormatToUse) & ")"
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & "     " & dvalbarratorta.ToString(QueryGraph2DAllMember.MeasureFormatToUse)
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & "     " & dvalmejorabarra.ToString(QueryGraph2DAllMember.MeasureFormatToUse)
                                        ToolTipText = ToolTipText & vbCrLf
                                    ElseIf (QueryGraph2DAllMember.MeasurePairSeparatePoints = True) Then

                                        i_real = iSeriesIndex
                                        i_column = iStartPositionIndex
                                        ToolTipText = ""
                                        If i_real < 0 Then Exit Select
                                        If QueryGraph2DAllMember.Groups Is Nothing Then Exit Select
                                        If QueryGraph2DAllMember.Groups.Count <= 0 Then Exit Select
                                        If QueryGraph2DAllMember.GroupSetters Is Nothing Then Exit Select
                                        If QueryGraph2DAllMember.GroupSetters.Count <= 0 Then Exit Select
                                        If i_column < 0 Then Exit Select
                                        If i_column >= QueryGraph2DAllMember.Groups.Count Then Exit Select
                                        If Not QueryGraph2DAllMember.GroupSetters.Item(QueryGraph2DAllMember.Groups.Item(i_column), CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Item(CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).Measure1index).MeasureName) Is Nothing Then
                                            oGroupSetter = QueryGraph2DAllMember.GroupSetters.Item(QueryGraph2DAllMember.Groups.Item(i_column), CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Item(CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).Measure1index).MeasureName)
                                        End If
                                        If oGroupSetter Is Nothing Then Exit Select
                                        Dim pointground As PointF = cGroup1.ChartData.SeriesList(iSeriesIndex).PointData(iStartPositionIndex)
                                        Dim dvalarrivometer As Double = pointground.X
                                        Dim dvaluemember As Double = pointground.Y
                                        Dim pointnext2 As PointF = graph.ChartGroups(1).ChartData.SeriesList(0).PointData(iStartPositionIndex)
                                        Dim dvaltimemeter As Double = pointnext2.Y
                                        ToolTipText = ToolTipText & oGroupSetter.Caption
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & Chart2DControl.ChartGroups(0).ChartData.SeriesList(iSeriesIndex).Label
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & QueryGraph2DAllMember.QueryMeasuresInMDX.Item(QueryGraph2DAllMember.Measure1UniqueName).MeasureCaption
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & "     (" & dvalarrivometer.ToString(QueryGraph2DAllMember.Measure1Format) & ")"
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & "     " & dvaluemember.ToString(QueryGraph2DAllMember.Measure1Format)
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & QueryGraph2DAllMember.QueryMeasuresInMDX.Item(QueryGraph2DAllMember.Measure2UniqueName).MeasureCaption
                                        ToolTipText = ToolTipText & " SUM"
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & "     " & dvaltimemeter.ToString(QueryGraph2DAllMember.Measure2Format)
                                        ToolTipText = ToolTipText & vbCrLf
                                        m_strCaption = oGroupSetter.Caption
                                    Else
                                        i_real = iSeriesIndex
                                        i_column = iStartPositionIndex
                                        ToolTipText = ""
                                        If i_real < 0 Then Exit Select
                                        ' This branch also requires the series index to be below
                                        ' the measure count.
                                        If i_real >= CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Count Then Exit Select
                                        If QueryGraph2DAllMember.Groups Is Nothing Then Exit Select
                                        If QueryGraph2DAllMember.Groups.Count <= 0 Then Exit Select
                                        If QueryGraph2DAllMember.GroupSetters Is Nothing Then Exit Select
                                        If QueryGraph2DAllMember.GroupSetters.Count <= 0 Then Exit Select
                                        If i_column < 0 Then Exit Select
                                        If i_column >= QueryGraph2DAllMember.Groups.Count Then Exit Select
                                        If Not QueryGraph2DAllMember.GroupSetters.Item(QueryGraph2DAllMember.Groups.Item(i_column), CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Item(CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).Measure1index).MeasureName) Is Nothing Then
                                            oGroupSetter = QueryGraph2DAllMember.GroupSetters.Item(QueryGraph2DAllMember.Groups.Item(i_column), CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Item(CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).Measure1index).MeasureName)
                                        End If
                                        If oGroupSetter Is Nothing Then Exit Select
                                        Dim pointlinea As PointF = cGroup1.ChartData.SeriesList(iSeriesIndex).PointData(iStartPositionIndex)
                                        Dim dvalporcentaje As Double = pointlinea.Y
                                        Dim pointbarra As PointF = graph.ChartGroups(1).ChartData.SeriesList(iSeriesIndex).PointData(iStartPositionIndex)
                                        Dim dvalbarratorta As Double = pointbarra.Y
                                        ToolTipText = ToolTipText & oGroupSetter.Caption
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & QueryGraph2DAllMember.QueryMeasuresInMDX.Item(QueryGraph2DAllMember.Measure1UniqueName).MeasureCaption
                                        ToolTipText = ToolTipText & vbCrLf
                                        ' Example: with Measure1Format "0.00%", a Y of 0.25 prints
                                        ' "     25.00%", since the % in a .NET format multiplies
                                        ' by 100.
                                        ToolTipText = ToolTipText & "     " & dvalporcentaje.ToString(QueryGraph2DAllMember.Measure1Format)
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & QueryGraph2DAllMember.QueryMeasuresInMDX.Item(QueryGraph2DAllMember.Measure2UniqueName).MeasureCaption
                                        ToolTipText = ToolTipText & vbCrLf
                                        ToolTipText = ToolTipText & "     " & dvalbarratorta.ToString(QueryGraph2DAllMember.Measure2Format)
                                        ToolTipText = ToolTipText & vbCrLf
                                        m_strCaption = oGroupSetter.Caption
                                    End If
                                ElseIf ((CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IfStacked = True)) Then
                                    i_real = iSeriesIndex
                                    i_column = iStartPositionIndex
                                    ToolTipText = ""
                                    If i_real < 0 Then Exit Select
                                    If i_real >= CubePlayerResultsTableSource.QueryTableResult.QueryMeasures.Count Then Exit Select
                                    Dim QueryGraph2DAllMember As QueryGraph2DAllMember = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember)
                                    Dim oGroupSetter As GroupSetter = Nothing
                                    If QueryGraph2DAllMember.GroupSetters Is Nothing Then Exit Select
                                    ' No upper bound is checked on the position. The Y array of
                                    ' the series decides whether i_column is in range, and an
                                    ' index outside it ends in the outer Catch.
                                    If i_column < 0 Then Exit Select
                                    Dim sTarget As String
                                    sTarget = ""
                                    sTarget = sTarget & "Measure : " & QueryGraph2DAllMember.GraphName & vbCrLf
                                    sTarget = sTarget & "Value  : "
                                    ' Format applies MeasureFormat to the Y value at position
                                    ' i_column of the hit series in group 0. Example: a Y of
                                    ' 1234.5 with "0.0" gives "Value  : 1234.5".
                                    sTarget = sTarget & Format(graph.ChartGroups.Group0.ChartData.SeriesList(iSeriesIndex).Y(i_column), QueryGraph2DAllMember.MeasureFormat)
                                    ToolTipText = ToolTipText & sTarget
                                End If
                            End If
                        End If
                End Select
                ' Assigning only on change keeps the same text from being reassigned on every
                ' mouse move.
                If (ToolTipText <> mvarTooltip.ToolTipText) Then

                    mvarTooltip.ToolTipText = ToolTipText
                End If
            Catch ex As Exception
                ' Any exception while building the text clears the tooltip instead of leaving the
                ' event handler.
                mvarTooltip.ToolTipText = ""
            End Try
        End If
    End Sub

#End Region

End Class
End Namespace
