' Mouse handling for the 3D chart of the static cube report. A right click on a plotted point is
' mapped back to a cell of the results grid, may scroll the query grid to that cell, and opens a
' popup menu holding the selected-measure item. Moving the mouse keeps a tooltip showing the
' point's axis labels and value. Both handlers hit-test chart group 0 with CoordToDataIndex, read
' the series index as the dimension position and the point index as the measure position, then add
' the fixed row and column counts of QueryStaticResult to reach grid coordinates. How far the
' mapping goes depends on DisplayMode, on MeasureAxisPosition, and on whether
' menuSelectedMeasure's Tag carries a QueryGraph2DAllMember that names a graph measure. Both
' handlers use the 3D hit-test indices to index GraphControl's series as well, and both swallow
' any exception.
Imports System.Windows.Forms
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1FlexGrid

Imports AdomdServer = Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerStaticReportGraph2DSource
        Inherits CubePlayerStaticReportBaseSource
        Implements IQueryGraph2DStyle


#Region " Fields "

#End Region


#Region " Methods "

        ''' <summary>
        ''' Left clicks are passed on to OnGraphControlPieMoueUp. A right click on a plotted point
        ''' rebuilds and shows the popup after trying to bring the matching grid cell into view.
        ''' Clicks off any point, and other buttons, do nothing.
        ''' </summary>
        Private Sub OnChartControl3DMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GraphControl3D.MouseUp
            ' Any exception inside, for example an out-of-range series index, is caught and
            ' ignored, and the popup is then not shown.
            Try
                ' GetType Is compares the exact runtime type, so a control derived from C1Chart3D
                ' is ignored as well.
                If (Not sender.GetType() Is (GetType(C1Chart3D))) Then
                    Return
                End If

                If (e.Button = MouseButtons.Left) Then
                    Me.OnGraphControlPieMoueUp(sender, e)
                    Return
                End If

                If (Not (e.Button = MouseButtons.Right)) Then
                    Return
                End If

                Dim chartControl As C1Chart3D = CType(sender, C1Chart3D)
                Dim nClickedMeasureIndex1 As Integer = 0
                Dim nClickedDimIdx As Integer = -1
                Dim nClickedMeasureIdx As Integer = -1
                Dim nClickedDimMemberIdx As Integer = -1
                Dim cplGroup As Chart3DGroup = chartControl.ChartGroups.Group0
                Dim sGraphName As String = ""
                Dim bAllMeasure As Boolean = False
                Dim bVisibleMeasure As Boolean = False
                Dim sCellMeasureCaption As String = ""
                Dim nClickedRowIdx As Integer = -1
                Dim nClickedColIdx As Integer = -1
                Dim nRowIndex As Integer = 0
                Dim nColIndex As Integer = 0
                Dim measureCellStyle As CellStyle = Nothing
                Dim nClickedMeasureIndex2 As Integer

                bVisibleMeasure = False

                With Me.GraphControl3D
                    ' The series index goes into nClickedColIdx and the point index into
                    ' nClickedRowIdx. Both start at -1, and the block below runs only when both
                    ' come back non-negative.
                    .ChartGroups.Group0.ChartData.CoordToDataIndex(e.X, e.Y, nClickedColIdx, nClickedRowIdx)

                    If (nClickedColIdx >= 0) AndAlso (nClickedRowIdx >= 0) Then
                        ' From here on, the series index stands for the dimension position and the
                        ' point index for the measure position, whatever the names of the ByRef
                        ' targets suggest.
                        nClickedDimIdx = nClickedColIdx
                        nClickedMeasureIdx = nClickedRowIdx

                        ' Grid row is the fixed rows plus the series index, and grid column is the
                        ' fixed columns plus the point index. With 2 fixed rows, 1 fixed column,
                        ' series 3 and point 4, this gives cell (5, 5). These offsets are reused
                        ' below as the starting grid coordinates.
                        Select Case Me.QueryStaticResult.DisplayMode
                            Case DisplayModeEnum.DataInRows, DisplayModeEnum.DataInColumns
                                nRowIndex += Me.QueryStaticResult.FixedRowCount
                                nColIndex += Me.QueryStaticResult.FixedColumnCount
                                nRowIndex += nClickedColIdx
                                nColIndex += nClickedRowIdx
                                With Me.CubePlayerResultsTableSource.GridQueryResults

                                    Dim MeasureCell As QueryStaticReportCell = Nothing
                                    Dim m4 As QueryMeasure = Nothing
                                    If (Not .GetUserData(nRowIndex, nColIndex) Is Nothing) AndAlso (.GetUserData(nRowIndex, nColIndex).GetType Is GetType(QueryStaticReportCell)) Then
                                        MeasureCell = .GetUserData(nRowIndex, nColIndex)
                                    End If

                                    If (Not MeasureCell Is Nothing) AndAlso (MeasureCell.CellValue <> 0.0) Then
                                        bVisibleMeasure = True
                                        measureCellStyle = .GetCellStyle(nRowIndex, nColIndex)
                                    End If

                                End With

                            Case DisplayModeEnum.DataInPageColumns
                        End Select

                        ' An all-measures selection carried in the menu item's Tag turns off the
                        ' grid navigation below, but the popup is still shown.
                        If (Not (menuSelectedMeasure.Tag Is Nothing) AndAlso (menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember))) Then
                            If (CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).IsAllMeasure = True) Then
                                bAllMeasure = True
                            End If
                        End If

                        ' The popup is rebuilt on each right click, so it holds only
                        ' menuSelectedMeasure.
                        If (Me.PopupMenu.Items.Count > 0) Then
                            Me.PopupMenu.Items.Clear()
                        End If

                        Me.PopupMenu.Items.Add(menuSelectedMeasure)

                        Select Case Me.QueryStaticResult.DisplayMode
                            Case DisplayModeEnum.DataInRows, DisplayModeEnum.DataInColumns
                                ' This Exit Select leaves the DisplayMode Select and jumps
                                ' straight to showing the popup. The pair-measure and stacked
                                ' checks below do the same.
                                If (bAllMeasure = True) Then Exit Select

                                If (Not (Me.QueryGraph2DAllMember Is Nothing)) AndAlso ((Me.QueryGraph2DAllMember.IsPairMeasure)) Then Exit Select
                                If (Not (Me.QueryGraph2DAllMember Is Nothing)) AndAlso (Me.QueryGraph2DAllMember.IfStacked) Then Exit Select

                                ' The click is now tracked in full grid coordinates, starting from
                                ' the offset cell computed above.
                                nClickedRowIdx = nRowIndex
                                nClickedColIdx = nColIndex

                                ' In case 0 the point index is multiplied by the measure count to
                                ' find a column; in case 1 the series index is multiplied to find
                                ' a row.
                                Select Case Me.QueryStaticResult.MeasureAxisPosition
                                    Case 0
                                        ' These Exit Select statements leave only the axis Select,
                                        ' so the popup still appears.
                                        If (Me.QueryStaticResult.QueryMeasures Is Nothing) Then Exit Select
                                        If (Me.QueryStaticResult.QueryMeasures.Count <= 0) Then Exit Select

                                        If (menuSelectedMeasure.Tag Is Nothing) Then

                                            ' Example: point 2, 3 measures and 1 fixed column give
                                            ' column 2*3+1 = 7. This path then reaches the
                                            ' empty-name check below and ends there without
                                            ' scrolling the grid.
                                            nClickedColIdx = nClickedMeasureIdx * Me.QueryStaticResult.QueryMeasures.Count + Me.QueryStaticResult.FixedColumnCount

                                        ElseIf (menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember)) Then

                                            ' A named graph measure is located by its header
                                            ' caption instead of by arithmetic, further below.
                                            sGraphName = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).GraphName

                                        Else

                                            nClickedColIdx = nClickedMeasureIdx * Me.QueryStaticResult.QueryMeasures.Count + Me.QueryStaticResult.FixedColumnCount

                                            Exit Select
                                        End If

                                        ' An empty name is reached both when Tag was Nothing and
                                        ' when GraphName is empty. The arithmetic column is kept
                                        ' and no grid cell is scrolled to.
                                        If (sGraphName = "") Then

                                            nClickedColIdx = nClickedMeasureIdx * Me.QueryStaticResult.QueryMeasures.Count + Me.QueryStaticResult.FixedColumnCount

                                            Exit Select
                                        End If

                                        ' The data row is the series index plus the fixed rows, so
                                        ' series 4 with 2 fixed rows reads row 6.
                                        Dim nMeasureRowIdx As Integer = nClickedDimIdx + Me.QueryStaticResult.FixedRowCount

                                        Dim nMeasureIdx As Integer = -1

                                        If (Not (Me.QueryStaticResult Is Nothing)) AndAlso (Not (Me.QueryStaticResult Is Nothing)) AndAlso (Not (Me.GridQueryControl Is Nothing)) Then

                                            Dim i1 As Integer = 0
                                            With Me.GridQueryControl
                                                Dim rowCell As AdomdServer.Cell = Nothing
                                                Dim measure1 As QueryMeasure = Nothing
                                                Dim bDone1 As Boolean = False

                                                ' Columns are scanned left to right from the first
                                                ' data column, checking every fixed row in each
                                                ' column. Each header member on the Measures level
                                                ' whose caption equals sGraphName counts as one
                                                ' occurrence. The zero-based occurrence equal to the
                                                ' clicked point picks the column, so point 1 selects
                                                ' the second matching column. If nothing matches,
                                                ' nClickedColIdx keeps the offset column set above.
                                                If .Rows.Fixed > 0 Then
                                                    For nCol As Integer = Me.QueryStaticResult.FixedColumnCount To .Cols.Count - 1

                                                        For j As Integer = 0 To .Rows.Fixed - 1

                                                            If (Not (.GetUserData(j, nCol) Is Nothing)) AndAlso (.GetUserData(j, nCol).GetType Is GetType(AdomdServer.Member)) Then
                                                                If (CType(.GetUserData(j, nCol), AdomdServer.Member).LevelName.Equals("[Measures].[MeasuresLevel]") AndAlso _
                                                                    CType(.GetUserData(j, nCol), AdomdServer.Member).Caption.Equals(sGraphName)) Then

                                                                    nMeasureIdx = nMeasureIdx + 1
                                                                    If (nMeasureIdx = nClickedMeasureIdx) Then
                                                                        nClickedColIdx = nCol
                                                                        bDone1 = True
                                                                        ' This Exit For leaves only the row loop; bDone1
                                                                        ' then stops the column loop.
                                                                        Exit For
                                                                    End If

                                                                End If
                                                            End If

                                                        Next j

                                                        If (bDone1) Then Exit For

                                                    Next nCol
                                                End If

                                                ' The grid scrolls only when the target cell's user
                                                ' data is an ADOMD Cell. Header or empty positions
                                                ' leave the grid where it is.
                                                If (Not .GetUserData(nMeasureRowIdx, nClickedColIdx) Is Nothing) AndAlso (.GetUserData(nMeasureRowIdx, nClickedColIdx).GetType Is GetType(AdomdServer.Cell)) Then
                                                    rowCell = .GetUserData(nMeasureRowIdx, nClickedColIdx)
                                                End If
                                                If Not rowCell Is Nothing Then
                                                    .ShowCell(nMeasureRowIdx, nClickedColIdx)
                                                End If
                                            End With

                                        End If

                                    Case 1
                                        If (Me.QueryStaticResult.QueryMeasures Is Nothing) Then Exit Select
                                        If (Me.QueryStaticResult.QueryMeasures.Count <= 0) Then Exit Select

                                        ' Example: series 2, 3 measures and 2 fixed rows give row
                                        ' 2*3+2 = 8. The column stays at the offset point column.
                                        nClickedRowIdx = nClickedDimIdx * Me.QueryStaticResult.QueryMeasures.Count + Me.QueryStaticResult.FixedRowCount

                                        Dim seriesLabel As GraphLabel = Nothing
                                        ' When GraphControl's series at this index carries a
                                        ' GraphLabel, its Index replaces the computed row
                                        ' outright.
                                        If Me.GraphControl.ChartGroups(0).ChartData.SeriesList(nClickedDimIdx).Tag Is Nothing = False _
                                           AndAlso Me.GraphControl.ChartGroups(0).ChartData.SeriesList(nClickedDimIdx).Tag.GetType Is GetType(GraphLabel) Then

                                            seriesLabel = Me.GraphControl.ChartGroups(0).ChartData.SeriesList(nClickedDimIdx).Tag
                                        End If
                                        If seriesLabel Is Nothing = False Then
                                            nClickedRowIdx = seriesLabel.Index
                                        End If

                                        If (Not (Me.QueryStaticResult Is Nothing)) AndAlso (Not (Me.QueryStaticResult Is Nothing)) AndAlso (Not (Me.GridQueryControl Is Nothing)) Then

                                            With Me.GridQueryControl
                                                Dim rowCell As AdomdServer.Cell = Nothing
                                                Dim measure1 As QueryMeasure = Nothing
                                                ' As in case 0, ShowCell runs only when the cell's
                                                ' user data is an ADOMD Cell.
                                                If Not .GetUserData(nClickedRowIdx, nClickedColIdx) Is Nothing AndAlso .GetUserData(nClickedRowIdx, nClickedColIdx).GetType Is GetType(AdomdServer.Cell) Then
                                                    rowCell = .GetUserData(nClickedRowIdx, nClickedColIdx)
                                                End If
                                                If Not rowCell Is Nothing Then
                                                    .ShowCell(nClickedRowIdx, nClickedColIdx)
                                                End If
                                            End With

                                        End If

                                End Select


                            ' Page-column mode works in data-relative positions. Row and column
                            ' start as the raw series and point indices, with no fixed offsets.
                            Case DisplayModeEnum.DataInPageColumns
                                If (bAllMeasure = True) Then Exit Select

                                If (Not (Me.QueryGraph2DAllMember Is Nothing)) AndAlso ((Me.QueryGraph2DAllMember.IsPairMeasure)) Then Exit Select
                                If (Not (Me.QueryGraph2DAllMember Is Nothing)) AndAlso (Me.QueryGraph2DAllMember.IfStacked) Then Exit Select

                                nClickedRowIdx = nClickedDimIdx

                                nClickedColIdx = nClickedMeasureIdx

                                Select Case Me.QueryStaticResult.MeasureAxisPosition
                                    Case 0
                                        If (Me.QueryStaticResult.QueryMeasures Is Nothing) Then Exit Select
                                        If (Me.QueryStaticResult.QueryMeasures.Count <= 0) Then Exit Select

                                        Dim nVisibleRowIndex As Integer = -1
                                        ' When the grid is filtered, the series index is read as a
                                        ' position among the visible data rows of Grid and turned
                                        ' into a data-row index. Example: 1 fixed row, grid row 2
                                        ' hidden, clicked series 1. Grid rows 1 and 3 count as
                                        ' visible positions 0 and 1, so the row becomes 3-1 = 2.
                                        ' If no match is found, the row stays unchanged.
                                        If (Me.QueryStaticResult.IsGridFiltered) Then
                                            For nFullRowIndex As Integer = Me.QueryStaticResult.FixedRowCount To Me.QueryStaticResult.FixedRowCount + Me.QueryStaticResult.RowCount - 1
                                                If (Me.Grid.Rows(nFullRowIndex).Visible = True) Then
                                                    nVisibleRowIndex += 1
                                                    If (nClickedRowIdx = nVisibleRowIndex) Then
                                                        nClickedRowIdx = nFullRowIndex - Me.QueryStaticResult.FixedRowCount
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If

                                        If (menuSelectedMeasure.Tag Is Nothing) Then

                                            ' This mode adds no fixed-column offset, so point 2
                                            ' with 3 measures gives column 6.
                                            nClickedColIdx = nClickedMeasureIdx * Me.QueryStaticResult.QueryMeasures.Count

                                        ElseIf (menuSelectedMeasure.Tag.GetType Is GetType(QueryGraph2DAllMember)) Then

                                            sGraphName = CType(menuSelectedMeasure.Tag, QueryGraph2DAllMember).GraphName

                                        Else

                                            nClickedColIdx = nClickedMeasureIdx * Me.QueryStaticResult.QueryMeasures.Count

                                            Exit Select
                                        End If

                                        If (sGraphName = "") Then

                                            nClickedColIdx = nClickedMeasureIdx * Me.QueryStaticResult.QueryMeasures.Count

                                            Exit Select
                                        End If

                                        ' The caption search uses the unfiltered series index for
                                        ' its row, not the visible-row result above.
                                        Dim nMeasureRowIdx As Integer = nClickedDimIdx + Me.QueryStaticResult.FixedRowCount

                                        Dim nMeasureIdx As Integer = -1

                                        ' Scans dimension 1 of DataArray at row nMeasureRowIdx,
                                        ' counting each cell whose measure caption equals
                                        ' sGraphName. The occurrence numbered like the clicked
                                        ' point gives the column, which is then made data-relative
                                        ' by subtracting the fixed columns.
                                        If (Not (Me.QueryStaticResult.DataArray Is Nothing)) Then
                                            For j As Integer = Me.QueryStaticResult.DataArray.GetLowerBound(1) To _
                                                               Me.QueryStaticResult.DataArray.GetUpperBound(1)

                                                Dim tableCell As QueryTableCell = Me.QueryStaticResult.DataArray.GetValue(nMeasureRowIdx, j)
                                                If (tableCell.CellMeasureCaption = sGraphName) Then
                                                    nMeasureIdx = nMeasureIdx + 1
                                                    If (nMeasureIdx = nClickedMeasureIdx) Then
                                                        nClickedColIdx = j
                                                        nClickedColIdx = nClickedColIdx - Me.QueryStaticResult.FixedColumnCount
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If

                                    Case 1
                                        If (Me.QueryStaticResult.QueryMeasures Is Nothing) Then Exit Select
                                        If (Me.QueryStaticResult.QueryMeasures.Count <= 0) Then Exit Select

                                        ' Same row arithmetic as in the row/column modes: series
                                        ' 2, 3 measures and 2 fixed rows give 8.
                                        nClickedRowIdx = nClickedDimIdx * Me.QueryStaticResult.QueryMeasures.Count + Me.QueryStaticResult.FixedRowCount

                                End Select

                        End Select

                        ' The popup opens at the click point converted to screen coordinates. This
                        ' happens for any right click that hit a point, whichever branch ran
                        ' above.
                        Me.PopupMenu.Show(Me.GraphControl3D.PointToScreen(New Point(e.X, e.Y)))

                    End If
                End With

                nClickedMeasureIndex2 = 5

            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Keeps mvarChart3DTooltips showing the labels and value of the point under the cursor,
        ''' and clears it when the cursor is off a point or over a zero or unmapped cell.
        ''' </summary>
        Private Sub ChartControl3D_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GraphControl3D.MouseMove

            Dim bIsVisibleMeasure As Boolean = False
            Dim sTooltipText As String = ""
            Dim nPointIdx As Integer = -1
            Dim nPageMeasureIdx1 As Integer = -1
            Dim seriesX As Integer = 0
            Dim seriesY As Integer = 0
            Dim measureCellStyle As CellStyle = Nothing
            bIsVisibleMeasure = False
            Try

                With Me.GraphControl3D
                    ' The same hit test as on mouse-up: the series index goes into
                    ' nPageMeasureIdx1 and the point index into nPointIdx.
                    .ChartGroups.Group0.ChartData.CoordToDataIndex(e.X, e.Y, nPageMeasureIdx1, nPointIdx)

                    If (nPageMeasureIdx1 >= 0) AndAlso (nPointIdx >= 0) Then

                        Select Case Me.QueryStaticResult.DisplayMode
                            Case DisplayModeEnum.DataInRows, DisplayModeEnum.DataInColumns
                                ' Maps the point to a grid cell in the same way as on mouse-up.
                                ' Only a QueryStaticReportCell with a non-zero value shows a
                                ' tooltip.
                                seriesX = seriesX + Me.QueryStaticResult.FixedRowCount
                                seriesY = seriesY + Me.QueryStaticResult.FixedColumnCount
                                seriesX = seriesX + nPageMeasureIdx1
                                seriesY = seriesY + nPointIdx
                                With Me.CubePlayerResultsTableSource.GridQueryResults

                                    Dim MeasureCell As QueryStaticReportCell = Nothing
                                    Dim m4 As QueryMeasure = Nothing
                                    If (Not .GetUserData(seriesX, seriesY) Is Nothing) AndAlso (.GetUserData(seriesX, seriesY).GetType Is GetType(QueryStaticReportCell)) Then
                                        MeasureCell = .GetUserData(seriesX, seriesY)
                                    End If

                                    If (Not MeasureCell Is Nothing) AndAlso (MeasureCell.CellValue <> 0.0) Then
                                        bIsVisibleMeasure = True
                                        measureCellStyle = .GetCellStyle(seriesX, seriesY)
                                    End If

                                End With

                            ' In page-column mode nothing is marked visible, so the tooltip is
                            ' cleared.
                            Case DisplayModeEnum.DataInPageColumns
                        End Select

                    End If
                End With

                If (bIsVisibleMeasure = True) AndAlso (Not (measureCellStyle Is Nothing)) Then

                    ' The text is the X-axis value label for the series, the Y-axis value label
                    ' for the point, a blank line, then the value.
                    sTooltipText = GraphControl3D.ChartArea.AxisX.ValueLabels(nPageMeasureIdx1).Text & vbCrLf
                    sTooltipText = sTooltipText & GraphControl3D.ChartArea.AxisY.ValueLabels(nPointIdx).Text & vbCrLf & vbCrLf

                    ' The value is read from GraphControl's series at the 3D hit-test indices. The
                    ' format "#,#.00" renders 1234.5 as "1,234.50".
                    Dim linePoint1 As PointF = GraphControl.ChartGroups.Group0.ChartData.SeriesList(nPageMeasureIdx1).PointData(nPointIdx)
                    sTooltipText = sTooltipText & Format(linePoint1.Y, "#,#.00")

                Else
                    ' Return skips the comparison below, so clearing happens here directly.
                    mvarChart3DTooltips.ToolTipText = ""
                    Return
                End If
            Catch ex As Exception
            End Try

            ' If the Try threw, whatever text was built so far is applied here, and that is empty
            ' when nothing was built. Assigning only when the text changes leaves the tooltip
            ' alone while the cursor stays on the same point.
            If (Not (sTooltipText = Me.mvarChart3DTooltips.ToolTipText)) Then
                Me.mvarChart3DTooltips.ToolTipText = sTooltipText
            End If

        End Sub

#End Region ' Methods

    End Class ' CubePlayerStaticReportGraph2DSource
End Namespace
