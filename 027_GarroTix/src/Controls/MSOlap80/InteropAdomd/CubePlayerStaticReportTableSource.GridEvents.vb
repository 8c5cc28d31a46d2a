' Handles the events of the C1FlexGrid that shows a static OLAP report table, keeping
' QueryStaticResult, the table style (IQueryTableStyle) and the grid in step. After a filter it
' recomputes whether the grid is filtered, refreshes the fast results table and redraws the chosen
' 2D chart before recalculating the selection. Column and row resizes either push new sizes into
' the mini-graph configurations of the measures through MiniGraph_Set_Internal or store widths and
' heights in the style. Column dragging is limited to the fixed columns, and the resulting order
' is saved as ColumnCollection. Owner drawing adds row numbers and filter icons, and a double
' click past the data columns toggles ColapsExpandExtraColumns through ColapseColumns and
' ExpandColumns.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Data
Imports C1.Win.C1FlexGrid
Imports GarroTix.Common
Imports GarroTix.Utility
Imports GarroTix.MiniGraph
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports C1.C1Preview


Imports GarroTixCommonDefinitions
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports GarroTix.WinForms


Imports GarroTix.Common.AlphaImageList

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerStaticReportTableSource
        Inherits CubePlayerStaticReportBaseSource





#Region "Face register values"


#End Region

#Region "events"


        ''' <summary>
        ''' Using this event reaction we refresh the filter state, the fast mode table and the chart after a filtering
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub GridQueryResults_AfterFilter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridQueryResults_MULTI.AfterFilter

            Dim QueryGraph1 As QueryContext.QueryGraph2DAllMember
            Dim sFall As String = ""

            Dim malavyiz As Boolean
            Dim legortik_old As Boolean

            legortik_old = Me.IsGridFiltered


            ' With no bound result there is nothing to refresh, so the handler returns before
            ' touching the grid.
            If QueryStaticResult Is Nothing Then
                Exit Sub
            End If
            ' LockFilter is a one-shot suppression: the first AfterFilter that sees it clears it
            ' and skips every refresh step, so the next filter is handled normally.
            If (QueryStaticResult.LockFilter = True) Then
                QueryStaticResult.LockFilter = False
                Exit Sub
            End If

            ' While grid redraw is switched off, or filtering is disabled, no refresh or chart
            ' update is done.
            If (Not GridQueryControl.Redraw) Then
                Exit Sub
            End If


            If (Not GridQueryControl.AllowFiltering) Then
                Exit Sub
            End If

            malavyiz = False


            QueryGraph1 = Nothing




            ' malavyiz becomes True only when the style is a QueryStaticReportPanel with
            ' Show2DGraph set; any other style or any exception leaves it False, and the chart
            ' step below is skipped.
            Try
                If (Not mvarIQueryTableStyle Is Nothing) Then
                    If (TypeOf mvarIQueryTableStyle Is QueryStaticReportPanel) Then
                        malavyiz = (CType(mvarIQueryTableStyle, QueryStaticReportPanel)).Show2DGraph
                    Else
                        If (TypeOf mvarIQueryTableStyle Is QueryStaticReport) Then
                        End If
                    End If
                End If


            Catch ex As Exception

            End Try


            Try
                If (GridQueryControl Is Nothing) Then
                    Exit Sub
                End If


                If (QueryStaticResult Is Nothing) Then
                    Exit Sub
                End If



                ' The filtered flag is only recomputed outside multi-query mode; in multi-query
                ' mode it keeps its last value.
                If QueryStaticResult.DisplayMode <> DisplayModeEnum.MultiQuery Then
                    Dim i As Integer

                    ' Two scans are chosen by grid shape: with no more columns than rows, it looks
                    ' for a column with an active filter, otherwise for a hidden row. For example
                    ' 5 columns and 20 rows picks the column scan. In both cases the flag is first
                    ' reset to False and set True at the first hit, and it is mirrored onto
                    ' QueryStaticResult.
                    If (Me.GridQueryControl.Cols.Count <= Me.GridQueryControl.Rows.Count) Then
                        Me.IsGridFiltered = False
                        If Not Me.QueryStaticResult Is Nothing Then
                            Me.QueryStaticResult.IsGridFiltered = False
                        End If
                        For i = 0 To GridQueryControl.Cols.Count - 1
                            If Not GridQueryControl.Cols(i).ActiveFilter Is Nothing AndAlso GridQueryControl.Cols(i).ActiveFilter.IsActive Then

                                Me.IsGridFiltered = True
                                If Not Me.QueryStaticResult Is Nothing Then
                                    Me.QueryStaticResult.IsGridFiltered = True
                                End If
                                Exit For
                            End If
                        Next
                    Else
                        Me.IsGridFiltered = False
                        If Not Me.QueryStaticResult Is Nothing Then
                            Me.QueryStaticResult.IsGridFiltered = False
                        End If
                        ' The row scan starts at row 0, so hidden fixed rows also count as
                        ' filtering.
                        For i = 0 To GridQueryControl.Rows.Count - 1
                            If GridQueryControl.Rows(i).Visible = False Then
                                Me.IsGridFiltered = True
                                If Not Me.QueryStaticResult Is Nothing Then
                                    Me.QueryStaticResult.IsGridFiltered = True
                                End If
                                Exit For
                            End If
                        Next

                    End If


                Else



                End If
            Catch ex As Exception


            End Try

            Try
                ' The fast-mode table is refreshed after every handled filter, using the current
                ' ResultsMode, whatever the filtered flag turned out to be.
                QueryStaticResult.SetTableResultsModeFast_AfterFilter(GridQueryControl, QueryStaticResult.ResultsMode)
            Catch ex As Exception
                Orion.Utility.E(ex)

            End Try


            Try
                ' LastMeasure is used as a direct key when it starts with "[MEASURES].[" (compared
                ' in upper case); any other value is matched against GraphName, taking the first
                ' equal graph.
                If malavyiz Then
                    Dim IQueryGraphStyle As IQueryGraphStyle = IQueryTableStyle
                    ' An empty or missing graph collection returns at once, which also skips the
                    ' CalculateSelection call at the end of the handler.
                    If Not QueryStaticResult.QueryGraph2DAllMembers Is Nothing AndAlso QueryStaticResult.QueryGraph2DAllMembers.Count >= 1 Then
                        If IQueryGraphStyle.LastMeasure.ToUpper.StartsWith("[MEASURES].[") Then
                            QueryGraph1 = QueryStaticResult.QueryGraph2DAllMembers(IQueryGraphStyle.LastMeasure)
                        Else
                            For Each graphItem As QueryContext.QueryGraph2DAllMember In QueryStaticResult.QueryGraph2DAllMembers
                                If graphItem.GraphName = IQueryGraphStyle.LastMeasure Then
                                    QueryGraph1 = graphItem
                                    Exit For
                                End If
                            Next
                        End If
                        If Not QueryGraph1 Is Nothing Then
                            ' AddPeriods is switched on only for the duration of this
                            ' InitialiseChart2d call and switched off again right after it.
                            QueryGraph1.AddPeriods = True
                            QueryGraph1.InitialiseChart2d(GridQueryControl)
                            QueryGraph1.AddPeriods = False
                        End If
                    Else
                        Return
                    End If

                End If
            Catch ex As Exception
                Orion.Utility.E(ex)
            End Try


            ' The selection is recalculated last, so it sees the final filter state and the
            ' refreshed table.
            CalculateSelection()

        End Sub
        ''' <summary>
        ''' Using this event reaction we allow the dragging of columns and rows before the filtering
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub GridQueryResults_BeforeFilter(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles GridQueryResults_MULTI.BeforeFilter
            Dim sFall As String = ""


            ' Dragging of both rows and columns is switched on again before each filter runs.
            GridQueryControl.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Both
        End Sub

        ''' <summary>
        ''' Assigns the given configurations to their measures and styles by the "measure" value,
        ''' then gives every configured measure the same height. The largest "hight" across the
        ''' configs is copied to all of them. For example heights 20, 35 and 28 leave every mini
        ''' graph at 35. Outside multi-query mode SetMiniGraph is called with True only when
        ''' RenderAdditionalCfg is empty.
        ''' </summary>
        Private Sub MiniGraph_Set_Internal(ByVal configs As List(Of IMiniGraphConfiguration))

            ' All displays are cleared first, so any measure missing from configs ends up with no
            ' mini graph.
            For Each item As QueryMeasure In QueryStaticResult.QueryMeasures
                item.Display = Nothing
            Next

            For Each item As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryMeasureStyle In IQueryTableStyle.QueryMeasureStyles
                item.Display = Nothing
            Next

            Dim max_value As Decimal = Nothing
            ' Nothing for a Decimal is 0, so found_semi starts at 0. all_semi becomes True only if
            ' some config has a height above 0.
            Dim found_semi As Decimal = Nothing
            Dim all_semi As Boolean = False

            For Each conf As IMiniGraphConfiguration In configs

                Dim measure_name As String = conf.GetValue(Of String)("measure")
                Dim quey_measure As QueryContext.QueryMeasure = QueryStaticResult.QueryMeasures(measure_name)
                Dim style_measure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryMeasureStyle = IQueryTableStyle.QueryMeasureStyles(measure_name)
                quey_measure.Display = conf
                If style_measure Is Nothing Then
                    style_measure = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryMeasureStyle()
                    style_measure.Caption = quey_measure.MeasureCaption
                    style_measure.UniqueName = quey_measure.MeasureName
                    style_measure.Display = conf
                Else
                    style_measure.Display = conf
                End If
                If conf.GetValue(Of Decimal)("hight") > found_semi Then
                    found_semi = conf.GetValue(Of Decimal)("hight")
                    all_semi = True
                End If
                ' The display type is set per measure right after its Display has been assigned.
                IQueryTableStyle.SetMeasureDisplayType(quey_measure)
            Next

            ' This second pass runs after the maximum height is known, so each configured measure
            ' gets the final value and not a running one.
            For Each queri_measure As QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
                If Not queri_measure.Display Is Nothing Then
                    queri_measure.Display.SetValue("hight", found_semi)
                    queri_measure.Display.SetValue("manual_hight", all_semi)

                End If

            Next
            ' In multi-query mode the configurations are stored but SetMiniGraph is not called.
            If Not QueryStaticResult.DisplayMode = QueryContext.DisplayModeEnum.MultiQuery Then


                If RenderAdditionalCfg.Count > 0 Then
                    SetMiniGraph(configs, False)
                Else
                    SetMiniGraph(configs, True)


                End If
            End If

        End Sub


        ''' <summary>
        ''' Clears ColapsExpandExtraColumns and shows the columns from FixedColumnCount to
        ''' FixedColumnCount + ColumnCount - 1; for example, 2 fixed columns and 4 data columns show
        ''' columns 2 to 5. An exception stops the loop silently, so some columns may stay hidden.
        ''' </summary>
        Public Sub ExpandColumns(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)

            Try
                ColapsExpandExtraColumns = False
                Dim counter As Integer


                For counter = QueryStaticResult.FixedColumnCount To (QueryStaticResult.FixedColumnCount + QueryStaticResult.ColumnCount - 1)
                    MyGridControl.Cols(counter).Visible = True

                Next

            Catch ex As Exception
            End Try

        End Sub


        ''' <summary>
        ''' Mirror of ExpandColumns: the flag is set to True before the loop, so it stays set even
        ''' if hiding fails partway through the same column range.
        ''' </summary>
        Public Sub ColapseColumns(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Try
                ColapsExpandExtraColumns = True
                Dim counter As Integer


                For counter = QueryStaticResult.FixedColumnCount To (QueryStaticResult.FixedColumnCount + QueryStaticResult.ColumnCount - 1)
                    MyGridControl.Cols(counter).Visible = False

                Next
            Catch ex As Exception


            End Try
        End Sub

        ''' <summary>
        ''' When a column is resized we store the new width, or the width of the mini graph of the measure
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub GridQueryResults_AfterResize(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.AfterResizeColumn
            Dim sFall As String = ""
            Dim kenyszerres As Integer = e.Col
            Dim mask_C1FG As C1.Win.C1FlexGrid.C1FlexGrid
            Dim currentccolum_value As String
            Dim query_hierarchy As QueryStaticReportHierarchy
            Dim sor_ind As Integer = e.Row
            Dim meret As Integer = 0
            mask_C1FG = Nothing
            currentccolum_value = ""
            ' For a data column with mini graphs active, the resize becomes the measure's manual
            ' width and all configured mini graphs are rebuilt. The handler then exits, so
            ' OnSetColumnsWidth is not called in this case.
            If e.Col >= QueryStaticResult.FixedColumnCount Then


                If varMiniGraph.Active Then
                    ' The measure is resolved from the header row at FixedRowCount and the resized
                    ' column; if none is found, nothing is stored at all.
                    Dim active_query_measure As QueryContext.QueryMeasure = QueryStaticResult.GetFastQueryMeasure(sender, QueryStaticResult.FixedRowCount, e.Col)

                    If active_query_measure Is Nothing Then Exit Sub
                    Dim width As Decimal = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid).Cols(e.Col).Width
                    Dim configs As New List(Of IMiniGraphConfiguration)
                    Dim need_run As Boolean = False
                    For Each meas As QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
                        If Not meas.Display Is Nothing Then
                            If meas.MeasureName = active_query_measure.MeasureName Then
                                meas.Display.SetValue("manual_width", True)
                                meas.Display.SetValue("width", width)

                            End If
                            ' need_run and configs include every measure that has a display, not
                            ' only the resized one, because MiniGraph_Set_Internal clears the
                            ' displays of all measures missing from the list.
                            need_run = True
                            configs.Add(meas.Display)
                        End If
                    Next

                    If need_run Then
                        MiniGraph_Set_Internal(configs)
                    End If
                    SetTableExtendedTableProperties_SetFixColumnWidth(True)
                    Exit Sub
                Else
                End If
            Else
            End If


            ' In multi-query mode a resize of a fixed column, or of any column while mini graphs
            ' are off, is not stored.
            If QueryStaticResult.DisplayMode = DisplayModeEnum.MultiQuery Then

                Exit Sub
            Else
            End If

            Try
                ' The width is read back from the grid after the resize and passed on with the
                ' column index.
                mask_C1FG = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
                meret = mask_C1FG.Cols(e.Col).Width
                OnSetColumnsWidth(e.Col, meret)

            Catch ex As Exception
            End Try

        End Sub


        Private Sub GridQueryResults_AfterResizeRows(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.AfterResizeRow
            Dim sFall As String = ""
            Dim kenyszerres As Integer = e.Col
            Dim mask_C1FG As C1.Win.C1FlexGrid.C1FlexGrid
            Dim currentccolum_value As String
            Dim query_hierarchy As QueryStaticReportHierarchy
            Dim oszlop_ind As Integer
            Dim sor_ind As Integer = e.Row
            Dim meret As Integer = 0
            mask_C1FG = Nothing
            currentccolum_value = ""
            ' When e.Col is below FixedColumnCount and mini graphs are active, the new row height
            ' becomes the manual height of every configured mini graph. The handler then exits
            ' without storing a row height in the style.
            If e.Col < QueryStaticResult.FixedColumnCount Then
                If varMiniGraph.Active Then
                    Dim hight As Decimal = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid).Rows(e.Row).Height
                    Dim configs As New List(Of IMiniGraphConfiguration)
                    Dim need_run As Boolean = False
                    For Each meas As QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
                        If Not meas.Display Is Nothing Then
                            meas.Display.SetValue("manual_hight", True)
                            meas.Display.SetValue("hight", hight)
                            need_run = True
                            configs.Add(meas.Display)
                        End If
                    Next

                    If need_run Then
                        MiniGraph_Set_Internal(configs)
                    End If

                    Exit Sub
                End If
            End If
            Try
                mask_C1FG = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
                meret = mask_C1FG.Rows(sor_ind).Height

                ' A header row's height is kept per row in RowHeightCollection under its index
                ' minus GridRowNumberCorrection; for example, row 1 with a correction of 1 is
                ' stored under key 0. Any old entry is removed first so Add does not hit a
                ' duplicate key. The whole collection is then saved to the style.
                If sor_ind < QueryStaticResult.FixedRowCount Then

                    sor_ind = sor_ind - Me.GridRowNumberCorrection
                    If (QueryStaticResult.RowHeightCollection.ContainsKey(sor_ind)) Then
                        QueryStaticResult.RowHeightCollection.Remove(sor_ind)
                    End If
                    QueryStaticResult.RowHeightCollection.Add(sor_ind, meret)
                    Me.IQueryTableStyle.SetValue("HeaderRowHightCollection", QueryStaticResult.RowHeightCollection)


                    SetTableExtendedTableProperties_SetFixColumnWidth(True)
                Else

                    ' A data row resize applies one height to every data row from FixedRowCount to
                    ' FixedRowCount + RowCount - 1. It is done inside BeginUpdate/EndUpdate so the
                    ' grid repaints once, and it is saved as RowHeight with DoWeHaveRowhight.
                    mask_C1FG.BeginUpdate()

                    For oszlop_ind = QueryStaticResult.FixedRowCount To QueryStaticResult.FixedRowCount + QueryStaticResult.RowCount - 1
                        mask_C1FG.Rows(oszlop_ind).Height = meret
                    Next
                    Me.IQueryTableStyle.SetValue("RowHeight", meret)
                    Me.IQueryTableStyle.SetValue("DoWeHaveRowhight", True)


                    SetTableExtendedTableProperties_SetFixColumnWidth(True)
                    mask_C1FG.EndUpdate()
                End If
            Catch ex As Exception


            End Try

        End Sub


        ''' <summary>
        ''' The setting of the status icons in case of filtering
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub GridQueryResults_OwnerDrawCell(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles GridQueryResults_MULTI.OwnerDrawCell

            Try
                ' Dragging and resizing are switched on again on every cell paint.
                GridQueryResults.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Both
                GridQueryControl.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.Both


                ' The row-number column gets text row - FixedRowCount + 1 on data and sum rows
                ' that are not nodes. For example, with 2 fixed rows, row 2 shows "1" and row 5
                ' shows "4". Node rows keep their own text.
                If (Not QueryStaticResult Is Nothing AndAlso QueryStaticResult.DoIHaveRowNumbers AndAlso QueryStaticResult.FixedRowCount > 0) Then
                    Dim newColumnIndex As Integer = Find_RowNumbersColumns()


                    If (newColumnIndex > -1) Then
                        If e.Col = newColumnIndex AndAlso Not GridQueryControl.Rows(e.Row).IsNode AndAlso e.Row >= QueryStaticResult.FixedRowCount AndAlso e.Row < (QueryStaticResult.FixedRowCount + QueryStaticResult.RowCount + QueryStaticResult.SumRowCount) Then
                            e.Text = (e.Row - QueryStaticResult.FixedRowCount + 1).ToString
                        End If


                    End If

                End If

                ' Filter icons are drawn only when filtering is allowed; the row numbers above are
                ' set either way.
                If Not GridQueryControl.AllowFiltering Then Exit Sub

                Dim MouseCol_colum As Integer
                Dim MouseCol_row As Integer
                Dim image1 As Image
                MouseCol_colum = GridQueryResults.MouseCol
                MouseCol_row = GridQueryResults.MouseRow

                image1 = Nothing

                ' Icons go only into the fixed header rows of real columns (e.Col not negative).
                If e.Row >= GridQueryResults.Rows.Fixed Or e.Col < 0 Then Exit Sub

                ' Cells smaller than 18 by 16 pixels are left to the grid. These are the sizes
                ' used to place the icon 18 pixels from the right edge and centre it vertically;
                ' for example, X 100, width 80, Y 0 and height 20 give the point (162, 2).
                If e.Bounds.Width < 18 Or e.Bounds.Height < 16 Then Exit Sub

                ' An active filter always shows the active icon; the plain filter icon appears
                ' only on the header cell under the mouse.
                If Not GridQueryResults.Cols(e.Col).ActiveFilter Is Nothing AndAlso GridQueryResults.Cols(e.Col).ActiveFilter.IsActive = True Then
                    image1 = My.Resources.filterActive

                ElseIf e.Col = MouseCol_colum AndAlso e.Row = MouseCol_row Then
                    image1 = My.Resources.filter

                End If

                If Not image1 Is Nothing Then
                    Dim g As Graphics
                    g = e.Graphics

                    ' where to draw
                    Dim pt As Point = New Point(CInt(e.Bounds.X + e.Bounds.Width - 18), CInt(e.Bounds.Y + (e.Bounds.Height - 16) / 2))
                    ' Let the grid draw the cell, clear clipping area
                    e.DrawCell(C1.Win.C1FlexGrid.DrawCellFlags.All)

                    ' Use of ImageAttributes to keep fushia transparent
                    Using transImg As New ImageAttributes()
                        transImg.SetColorKey(Color.Fuchsia, Color.Fuchsia)

                        ' Do the drawing
                        g.DrawImage(image1, New Rectangle(pt, image1.Size), 0, 0, image1.Width, image1.Height, GraphicsUnit.Pixel, transImg)
                    End Using

                    ' Tell the grid not to draw the cell
                    e.Handled = True
                End If

            Catch ex As Exception
                Orion.Utility.E(ex)
            End Try

        End Sub
        ''' <summary>
        ''' Using this event reaction we prevent the column movement outside of the fixed columns
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>

        Private Sub GridQueryResults_MouseDrag(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles GridQueryResults_MULTI.BeforeDragColumn

            Dim sFall As String = ""
            GridQueryResults.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Both

            ' fixomennyi counts the leading columns held by user groups and row numbers, from 0 to
            ' 2.
            Dim fixomennyi As Integer = 0
            If QueryStaticResult.DoIHaveUserGroups = True Then
                fixomennyi += 1
            End If
            If QueryStaticResult.DoIHaveRowNumbers = True Then
                fixomennyi += 1
            End If

            ' A drag is cancelled when the dragged column or its target lies outside the fixed
            ' columns.
            If e.Col > QueryStaticResult.FixedColumnCount - 1 Then
                e.Cancel = True

            Else
                If e.Position > QueryStaticResult.FixedColumnCount - 1 Then


                    e.Cancel = True
                End If
            End If
            ' The target is moved past the reserved columns even when the drag was cancelled; with
            ' both reserved columns present, a position of 0 or 1 becomes 2.
            If e.Position < fixomennyi Then e.Position = fixomennyi


            GridQueryControl.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Both

        End Sub

        ''' <summary>
        ''' Rebuilds ColumnCollection after a column drag from the user data in the last header row
        ''' of each fixed column. A hierarchy gives its HierarchyUniqueName and a String is used as
        ''' it stands. The key is the column index minus fixomennyi, so reserved columns are
        ''' skipped; for example, with fixomennyi 2, column 3 is stored under "1".
        ''' </summary>
        Private Sub OnGridQueryResultsAfterDragColumn(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles GridQueryResults_MULTI.AfterDragColumn
            Dim sFall As String = ""
            Dim szovegcsere As String = ""
            Dim kilep As Integer


            Try
                Dim oszlopind As Integer
                GridQueryControl.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Both
                ' The collection is cleared or created so that only the new order is kept.
                If Not QueryStaticResult.ColumnCollection Is Nothing Then
                    QueryStaticResult.ColumnCollection.Clear()
                Else
                    QueryStaticResult.ColumnCollection = New Dictionary(Of String, String)
                End If
                Dim fixomennyi As Integer = 0
                If QueryStaticResult.DoIHaveUserGroups = True Then
                    fixomennyi += 1
                End If
                If QueryStaticResult.DoIHaveRowNumbers = True Then
                    fixomennyi += 1
                End If

                For oszlopind = 0 To QueryStaticResult.FixedColumnCount - 1
                    If Not GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, oszlopind) Is Nothing Then
                        If CType(GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, oszlopind), Object).GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy) Then

                            szovegcsere = CType(GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, oszlopind), QueryStaticReportHierarchy).HierarchyUniqueName
                        ElseIf CType(GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, oszlopind), Object).GetType Is GetType(String) Then

                            szovegcsere = CType(GridQueryControl.GetUserData(QueryStaticResult.FixedRowCount - 1, oszlopind), String)

                        End If

                        kilep = oszlopind - fixomennyi
                        If kilep < 0 Then
                            Continue For
                        End If


                        QueryStaticResult.ColumnCollection.Add(kilep.ToString, szovegcsere)
                    End If

                Next

                ' The new order and its flag are written to the style so that they are kept with
                ' it.
                QueryStaticResult.DoIhaveNewColumnsOrder = True
                Me.IQueryTableStyle.SetValue("ColumnCollection", QueryStaticResult.ColumnCollection)
                Me.IQueryTableStyle.SetValue("DoIhaveNewColumnsOrder", QueryStaticResult.DoIhaveNewColumnsOrder)
            Catch ex As Exception


            End Try

        End Sub
        ''' <summary>
        ''' Collapse or expand the extra columns when they are double clicked
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>


        Private Sub GridQueryResults_MouseDoubleClick(ByVal sender As System.Object, ByVal e As MouseEventArgs) Handles GridQueryResults_MULTI.MouseDoubleClick
            Dim MVarGridControl As C1.Win.C1FlexGrid.C1FlexGrid
            Dim nyelvront As Integer
            Dim metsz As Integer
            Try

                ' mvarMouseRow and mvarMouseCol hold the last cell under the mouse; -1 means no
                ' cell, and the double click is ignored.
                If mvarMouseRow = -1 Then Exit Sub
                If mvarMouseCol = -1 Then Exit Sub

                ' Only Normal and ChartAndNormal modes with measures on the column axis react. A
                ' double click at column ColumnCount + FixedColumnCount or later toggles the flag;
                ' for example, with 2 fixed and 4 data columns that is column 6 onward.
                Select Case mvarDisplayMode
                    Case DisplayModeEnum.Normal, DisplayModeEnum.ChartAndNormal
                        MVarGridControl = GridQueryControl
                        nyelvront = mvarQueryStaticResult.FixedColumnCount
                        metsz = mvarQueryStaticResult.FixedRowCount
                        If mvarQueryStaticResult.MeasureAxisPosition = QueryMeasuresAxisPosiotionsEnum.Columns Then
                            If mvarMouseCol >= mvarQueryStaticResult.ColumnCount + nyelvront Then
                                ' The flag is flipped first and its new value picks collapse or
                                ' expand; both methods set it again to that same value.
                                ColapsExpandExtraColumns = Not ColapsExpandExtraColumns
                                If ColapsExpandExtraColumns = True Then
                                    ColapseColumns(GridQueryControl)
                                Else

                                    ExpandColumns(GridQueryControl)
                                End If
                                Exit Sub
                            End If
                        End If
                        MVarGridControl = Nothing
                End Select
            Catch ex As Exception
                Orion.Utility.E(ex)
            End Try
        End Sub

#End Region

    End Class
End Namespace
