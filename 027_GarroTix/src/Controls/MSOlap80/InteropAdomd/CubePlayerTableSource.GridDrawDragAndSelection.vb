' Paints row numbers and filter icons in the C1FlexGrid that shows a query table. It keeps column
' dragging inside the fixed header columns. It records a new header column order or frozen column
' count, both on QueryTableResult and through IQueryTableStyle.SetValue. The three correction
' properties count the helper columns (user groups, row numbers, column numbers, the total-only
' column) that sit ahead of the data-bound header columns, and the drag handlers use those counts
' to turn grid column indexes into zero-based logical ones. After a selection change,
' CalculateSelection walks each selected range, adds up the values of distinct visible value cells
' and publishes average, count and sum through OnPropertyChanged with PropertyEnum.CellInfo.
#Region " Imports "
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Orion

Imports C1.Win.C1FlexGrid

Imports GarroTix.MiniGraph.Formatting.Base

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.OrionCube
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.UtilityExtenders
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants
Imports Microsoft.SqlServer.MDX
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CpGridFilter
Imports GarroTix.Common.Errors.BaseErrorObjects
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Localization
Imports GarroTix.MiniGraph.Classes
Imports GarroTix.MiniGraph
Imports GarroTix.Common.Tooltips.ToolTipEventArgs.IToolTipDisplayObject
Imports GarroTix.Common.Tooltips
Imports System.ComponentModel
Imports GarroTix.Common.Tooltips.ToolTipEventArgs
Imports C1.Win.C1Chart
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Enumerations
Imports GarroTix.WinForms
Imports GarroTix.Common.Definitions
Imports System.Drawing.Imaging
Imports GarroTix.Common.Tooltips.XMLClasses


Imports GarroTix.Common.Errors

#End Region

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


        ''' <summary>
        ''' Runs for every painted cell. It first overrides the text of the row number column, then,
        ''' when filtering is allowed, overlays a filter glyph on fixed header cells. Any exception
        ''' goes to GarroTix.Orion.Utility.E, so a painting error does not escape the paint handler.
        ''' </summary>
        Private Sub GridQueryResults_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles GridQueryResults_MULTI.OwnerDrawCell

            Try
                ' Row numbering applies only when the result has row numbers and at least one
                ' fixed row; a result of -1 from Find_RowNumbersColumns means no row number column
                ' is present.
                If (QueryTableResult IsNot Nothing) AndAlso (QueryTableResult.DoIHaveRowNumbers = True) AndAlso (QueryTableResult.FixedRowCount > 0) Then
                    Dim iRowNumberColumn As Integer = Find_RowNumbersColumns()
                    If iRowNumberColumn > -1 Then

                        ' Only body rows are numbered, meaning data rows plus sum rows; with
                        ' FixedRowCount 2, RowCount 5 and SumRowCount 1, grid rows 2 through 7 get
                        ' text.
                        If (e.Col = iRowNumberColumn) AndAlso (e.Row >= QueryTableResult.FixedRowCount) AndAlso (e.Row < QueryTableResult.FixedRowCount + QueryTableResult.RowCount + QueryTableResult.SumRowCount) Then

                            ' Numbering starts at 1 on the first row below the header, so with two
                            ' fixed rows grid row 2 shows "1".
                            e.Text = (e.Row - QueryTableResult.FixedRowCount + 1).ToString()

                        End If

                    End If


                End If

                ' When filtering is off the method ends here, and the grid's default drawing
                ' paints the cell, including any row-number text set above.
                If Not GridQueryControl.AllowFiltering Then Exit Sub

                ' The mouse position is read at paint time, so the plain filter glyph appears only
                ' on the header cell under the pointer when that cell repaints.
                Dim filterColumn As Integer = GridQueryResults.MouseCol
                Dim filterRow As Integer = GridQueryResults.MouseRow
                Dim filteredRange As CellRange

                Dim FilterImage As Image = Nothing
                ' Only fixed grid rows in non-fixed grid columns can carry a glyph.
                If e.Row >= GridQueryResults.Rows.Fixed Or e.Col < GridQueryResults.Cols.Fixed Then Exit Sub
                ' The glyph is placed 18 pixels from the right edge and is 16 pixels high, so
                ' smaller cells are left to the default drawing.
                If (e.Bounds.Width < 18) Or (e.Bounds.Height < 16) Then Exit Sub


                ' An active filter shows the filterActive glyph in every fixed row of that column,
                ' whether or not the mouse is over it, except row 0 when a column-number row
                ' exists.
                If GridQueryResults.Cols(e.Col).ActiveFilter IsNot Nothing AndAlso GridQueryResults.Cols(e.Col).ActiveFilter.IsActive Then
                    If QueryTableResult.DoIHaveColNumbers = True AndAlso e.Row = 0 Then 'We are in setup column
                        FilterImage = Nothing
                    Else
                        FilterImage = My.Resources.filterActive

                    End If
                ElseIf e.Col = filterColumn AndAlso e.Row = filterRow Then
                    ' A header merged across several columns (c1 differs from c2) gets no glyph,
                    ' because it does not stand for a single filterable column.
                    filteredRange = GridQueryResults.GetMergedRange(filterRow, filterColumn)
                    If filteredRange.c1 = filteredRange.c2 Then
                        If QueryTableResult.DoIHaveColNumbers = True AndAlso e.Row = 0 Then 'We are in setup column
                            FilterImage = Nothing
                        ElseIf ((e.Row >= 0) AndAlso (e.Row < QueryTableResult.FixedRowCount) AndAlso (e.Col < QueryTableResult.FixedColumnCount)) Then 'We are in header
                            ' Inside the result's own fixed block, total-only mode never shows the
                            ' glyph, and other modes show it only on the last header row
                            ' (FixedRowCount - 1). Cells outside that block get the plain glyph.
                            If (QueryTableResult.DisplayMode = DisplayModeEnum.TotalOnly) Then
                                FilterImage = Nothing ' we do not want filter icons in total only mode
                            Else

                                If e.Row < QueryTableResult.FixedRowCount - 1 Then
                                    FilterImage = Nothing ' we do not want filter icons in headers except last one

                                Else
                                    FilterImage = My.Resources.filter
                                End If
                            End If
                        Else
                            FilterImage = My.Resources.filter
                        End If
                    Else
                        FilterImage = Nothing
                    End If
                End If

                If FilterImage IsNot Nothing Then
                    Dim g As Graphics = e.Graphics
                    Dim targetRectangle As Rectangle = e.Bounds
                    ' The glyph sits 18 pixels left of the right edge and is centred vertically;
                    ' for bounds X 100, Y 20, width 80, height 20 the point is (162, 22).
                    Dim targetPoint As New Point(Convert.ToInt32(targetRectangle.X + targetRectangle.Width - 18), Convert.ToInt32(targetRectangle.Y + (targetRectangle.Height - 16) / 2))

                    ' The cell's normal background, borders and text are drawn first so the glyph
                    ' lands on top of them.
                    e.DrawCell(DrawCellFlags.All)
                    Using imgAttr As New Imaging.ImageAttributes()
                        ' Fuchsia pixels in the glyph bitmaps are drawn as transparent.
                        imgAttr.SetColorKey(Color.Fuchsia, Color.Fuchsia)
                        g.DrawImage(FilterImage, New Rectangle(targetPoint, FilterImage.Size), 0, 0, FilterImage.Width, FilterImage.Height, GraphicsUnit.Pixel, imgAttr)
                    End Using
                    ' Marking the event handled stops the grid from drawing the cell again over
                    ' the glyph.
                    e.Handled = True

                End If

            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try

        End Sub

        Private Sub GridQueryResults_MouseLeaveCell1(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.MouseEnterCell
            Dim ss As String = ""
        End Sub

        Private Sub GridQueryResults_Keydown1(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GridQueryResults_MULTI.KeyDown
            Dim ss As String = ""
        End Sub
        ''' <summary>
        ''' Rebuilds QueryTableResult.ColumnCollection after a header column was dragged, reading
        ''' the new left-to-right order from the UserData of the fixed header cells. Keys are
        ''' logical column positions as strings, starting at "0" after the helper columns. Values
        ''' are the UniqueName of the Heirarchy or MemberProperty found in that cell.
        ''' </summary>
        Private Sub OnGridQueryResultsAfterDragColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles GridQueryResults_MULTI.AfterDragColumn

            Dim ss As String = ""
            Dim bs As String = ""

            ' Restores dragging and resizing in both directions before the rebuild, as the
            ' mouse-leave and key-down handlers also do.
            GridQueryResults.AllowDragging = AllowDraggingEnum.Both
            GridQueryControl.AllowResizing = AllowResizingEnum.Both

            Try

                Dim i As Integer
                Dim j As Integer
                Dim c As Integer
                Dim ord As Integer
                Dim shift As Integer

                ' An existing dictionary is cleared in place, so no entry for the old order
                ' survives into the new one.
                If QueryTableResult.ColumnCollection Is Nothing Then
                    QueryTableResult.ColumnCollection = New Dictionary(Of String, String)
                Else
                    QueryTableResult.ColumnCollection.Clear()
                End If

                ' ord is the number of helper columns in front of the first data-bound header
                ' column; with row numbers and column numbers shown it is 2, so grid column 2
                ' becomes key "0".
                ord = GridColumnNumberCorrection

                ' In total-only mode the header row holding the hierarchies is searched for from
                ' row 0, testing only column ord; if none matches, shift stays 0.
                If mvarDisplayMode = DisplayModeEnum.TotalOnly Then
                    shift = 0
                    For i = shift To QueryTableResult.FixedRowCount - 1
                        If Not GridQueryControl.GetUserData(i, ord) Is Nothing AndAlso GridQueryControl.GetUserData(i, ord).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                            shift = i
                            Exit For
                        End If
                    Next


                    ' Scanning starts at column ord, so keys run from "0" upward.
                    For j = ord To QueryTableResult.FixedColumnCount - 1
                        If (Not GridQueryControl.GetUserData(shift, j) Is Nothing) Then
                            If (GridQueryControl.GetUserData(shift, j).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)) _
                                Then
                                ss = CType(GridQueryControl.GetUserData(shift, j), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                            ElseIf (GridQueryControl.GetUserData(shift, j).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty)) Then
                                ss = CType(GridQueryControl.GetUserData(shift, j), Microsoft.AnalysisServices.AdomdClient.MemberProperty).UniqueName
                            End If

                            c = j - ord

                            If c < 0 Then GoTo lt4

                            QueryTableResult.ColumnCollection.Add(c.ToString, ss)

                        End If
lt4:
                    Next

                Else
                    ' Outside total-only mode the last fixed row carries the hierarchy or member
                    ' property of each header column, and all fixed columns are scanned.
                    For j = 0 To QueryTableResult.FixedColumnCount - 1
                        If Not GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, j) Is Nothing Then


                            If GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, j).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) Then
                                ss = CType(GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, j), GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                            ElseIf GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, j).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty) Then
                                ss = CType(GridQueryControl.GetUserData(QueryTableResult.FixedRowCount - 1, j), Microsoft.AnalysisServices.AdomdClient.MemberProperty).UniqueName
                            End If

                            ' Helper columns left of ord give a negative c and are skipped through
                            ' lt3.
                            c = j - ord
                            If c < 0 Then GoTo lt3

                            QueryTableResult.ColumnCollection.Add(c.ToString, ss)

                        End If
lt3:
                    Next

                End If

                ' Reached only when the whole rebuild succeeds; any exception ends the handler
                ' silently, without flagging or storing the new order.
                QueryTableResult.DoIhaveNewColumnsOrder = True
                IQueryTableStyle.SetValue("ColumnCollection", QueryTableResult.ColumnCollection)
                IQueryTableStyle.SetValue("DoIhaveNewColumnsOrder", QueryTableResult.DoIhaveNewColumnsOrder)


            Catch ex As Exception
            End Try
        End Sub


        Private Sub grid_do_drag(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridQueryResults_MULTI.DragLeave
            Dim a As String = ""
        End Sub

        ''' <summary>
        ''' Each time the mouse leaves a cell, dragging and resizing are reset to both directions.
        ''' </summary>
        Private Sub GridQueryResults_MouseLeaveCell(ByVal sender As Object,
               ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.MouseLeaveCell

            Dim ss As String = ""
            GridQueryResults.AllowDragging = AllowDraggingEnum.Both
            GridQueryControl.AllowResizing = AllowResizingEnum.Both

            If GridQueryControl.AllowEditing Then
                If GridQueryControl.Editor IsNot Nothing Then

                End If
            End If

        End Sub

        ''' <summary>
        ''' Counts the helper columns that precede data-bound header columns: one each for user
        ''' groups, row numbers, column numbers and total-only mode. With user groups and row
        ''' numbers shown in normal mode it returns 2. If reading QueryTableResult throws, the count
        ''' reached so far is returned, which is 0 when the first check fails.
        ''' </summary>
        Public ReadOnly Property GridColumnNumberCorrection() As Integer
            Get
                Dim iColumnNumberCorrection As Integer = 0
                Try
                    If QueryTableResult.DoIHaveUserGroups Then iColumnNumberCorrection += 1
                    If QueryTableResult.DoIHaveRowNumbers Then iColumnNumberCorrection += 1
                    If QueryTableResult.DoIHaveColNumbers Then iColumnNumberCorrection += 1
                    If mvarDisplayMode = DisplayModeEnum.TotalOnly Then iColumnNumberCorrection += 1
                Catch ex As Exception

                End Try
                Return iColumnNumberCorrection
            End Get
        End Property

        ''' <summary>
        ''' The same count as GridColumnNumberCorrection, but without the user-group column.
        ''' BeforeDragColumn uses it as the leftmost allowed drop position.
        ''' </summary>
        Public ReadOnly Property GridFixedColumnNumberCorrection() As Integer
            Get
                Dim iColumnNumberCorrection As Integer = 0
                Try
                    If QueryTableResult.DoIHaveRowNumbers Then iColumnNumberCorrection += 1
                    If QueryTableResult.DoIHaveColNumbers Then iColumnNumberCorrection += 1
                    If mvarDisplayMode = DisplayModeEnum.TotalOnly Then iColumnNumberCorrection += 1
                Catch ex As Exception

                End Try
                Return iColumnNumberCorrection
            End Get
        End Property

        ''' <summary>
        ''' Returns 1 when a column-number row sits above the header, otherwise 0. It also returns 0
        ''' when QueryTableResult cannot be read.
        ''' </summary>
        Public ReadOnly Property GridRowNumberCorrection() As Integer
            Get
                Dim iRowNumberCorrection As Integer = 0
                Try
                    If QueryTableResult.DoIHaveColNumbers Then iRowNumberCorrection += 1
                Catch ex As Exception

                End Try
                Return iRowNumberCorrection
            End Get
        End Property

        ''' <summary>
        ''' Runs before a column drag and keeps it inside the header block. Total-only mode cancels
        ''' every drag, and so does a drag that starts or would end past the last fixed column
        ''' (FixedColumnCount - 1).
        ''' </summary>
        Private Sub GridQueryResults_MouseDrag(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles GridQueryResults_MULTI.BeforeDragColumn

            Dim a As String = ""
            GridQueryResults.AllowDragging = AllowDraggingEnum.Both
            Dim x As Integer
            x = GridFixedColumnNumberCorrection


            If DisplayMode = DisplayModeEnum.TotalOnly Then
                e.Cancel = True
            End If
            If e.Col > QueryTableResult.FixedColumnCount - 1 Then
                e.Cancel = True
            Else
                If e.Position > (QueryTableResult.FixedColumnCount - 1) Then
                    e.Cancel = True
                End If
            End If

            ' The drop position is clamped so no column moves in front of the row-number,
            ' column-number or total-only columns; with x 2 a drop at 0 becomes 2. The clamp also
            ' applies to a cancelled drag.
            If e.Position < x Then
                e.Position = x
            End If
        End Sub

        Private Sub GridQueryResults_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles GridQueryResults_MULTI.BeforeSort
            Dim a As String = ""
        End Sub

        Private Sub GridQueryResults_AfterDragColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles GridQueryResults_MULTI.AfterDragColumn
            Dim a As String = ""
        End Sub

        ''' <summary>
        ''' A key press resets dragging and resizing to both directions.
        ''' </summary>
        Private Sub GridQueryResults_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GridQueryResults_MULTI.KeyDown
            Dim zsu As String = ""
            If e.KeyCode = Keys.A Then
                Dim keyText As String = ""
            End If

            Dim ss As String = ""
            Dim a As String = ""

            GridQueryResults.AllowDragging = AllowDraggingEnum.Both
            GridQueryControl.AllowResizing = AllowResizingEnum.Both

            Try

            Catch ex As Exception
            End Try


        End Sub
        ''' <summary>
        ''' After the user freezes columns, Cols.Frozen (a column count) is stored in the style
        ''' under the keys "bDoWeHaveFrozenRows" and "iFrozenRowNumber" and copied onto
        ''' QueryTableResult.
        ''' </summary>
        Private Sub _Frozen_Columns(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.AfterFreezeColumn

            IQueryTableStyle.SetValue("bDoWeHaveFrozenRows", True)
            IQueryTableStyle.SetValue("iFrozenRowNumber", GridQueryControl.Cols.Frozen)


            QueryTableResult.DoWeFrozenColumns = True
            QueryTableResult.NumberOfFrozenColumns = GridQueryControl.Cols.Frozen

        End Sub

        ''' <summary>
        ''' On each selection change the highlight style is applied before the selection statistics
        ''' are recomputed.
        ''' </summary>
        Public Overridable Sub OnAfterSelChange(sender As Object, e As System.EventArgs) Handles GridQueryResults_MULTI.AfterSelChange

            ' Versions below "2.7" skip both steps unless the edition is "TE", which is compared
            ' case-insensitively through ToUpper.
            If (CPVersionSet < "2.7") AndAlso (CPEdition1.ToUpper <> "TE") Then Exit Sub
            SetHighlightStyle()
            CalculateSelection()

        End Sub

        ''' <summary>
        ''' Copies the whole grid, fixed rows and columns included, to the clipboard as Unicode
        ''' text, whatever was selected beforehand.
        ''' </summary>
        Private Sub MenuCopySelectionToClipboard(sender As Object, e As EventArgs)
            If GridQueryResults_MULTI Is Nothing Then
                Exit Sub
            End If

            If GridQueryResults_MULTI.GetSelections.Length > 1 Or (GridQueryResults_MULTI.GetSelections.Length = 1 AndAlso ((GridQueryResults_MULTI.GetSelections(0).r1 <> GridQueryResults_MULTI.GetSelections(0).r2) Or (GridQueryResults_MULTI.GetSelections(0).c1 <> GridQueryResults_MULTI.GetSelections(0).c2))) Then
                ' Continue sub
            End If

            Try
                Dim Clip As String = ""
                ' Selecting the full range replaces the user's selection, and Clip then returns
                ' the text of every cell in it.
                Dim range As CellRange = GridQueryResults_MULTI.GetCellRange(0, 0, GridQueryResults_MULTI.Rows.Count - 1, GridQueryResults_MULTI.Cols.Count - 1)
                GridQueryResults_MULTI.Select(range, False)
                Clip = GridQueryResults_MULTI.Clip
                ' Empty grid text leaves the clipboard untouched, and clipboard failures are
                ' ignored.
                If Not Clip = "" Then
                    Clipboard.SetText(Clip, TextDataFormat.UnicodeText)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Builds the status text with the average, count and sum of the selected value cells. A
        ''' cell covered by several selected ranges is counted once, hidden rows are skipped, and
        ''' the number format comes from the first measure reached. For three cells holding 10, 20
        ''' and 30 it reports average 20, count 3 and sum 60.
        ''' </summary>
        Public Sub CalculateSelection()

            Try

                Dim selectedValueSum As Double = 0D
                Dim selectedValueAvgNumerator As Double = 0D
                Dim selectedValueAvg As Double = 0D
                Dim selectedValueCount As Double = 0D


                Dim ValueStr As String
                Dim ValueAvgStr As String
                Dim ValueCountStr As String

                ' Fallback format used when no measure supplies FormatStringToUse: thousands
                ' separators and four decimals.
                Dim sFormatCode As String = "#,#0.0000"
                Dim bFormatSet As Boolean = False
                Dim nSelColMin As Integer = 0
                Dim nSelColMax As Integer = 0
                Dim nSelRowMin As Integer = 0
                Dim nSelRowMax As Integer = 0

                ' Statistics need at least two selected cells, either several ranges or one range
                ' spanning more than one row or column; a single cell clears the CellInfo text.
                If GridQueryResults_MULTI.GetSelections.Length > 1 Or (GridQueryResults_MULTI.GetSelections.Length = 1 AndAlso ((GridQueryResults_MULTI.GetSelections(0).r1 <> GridQueryResults_MULTI.GetSelections(0).r2) Or (GridQueryResults_MULTI.GetSelections(0).c1 <> GridQueryResults_MULTI.GetSelections(0).c2))) Then
                    ' Continue sub
                Else
                    OnPropertyChanged(PropertyEnum.CellInfo, "")
                    Exit Sub
                End If


                ' An empty grid ends the method without changing CellInfo.
                If GridQueryResults_MULTI.Rows.Count < 1 Or GridQueryResults_MULTI.Cols.Count < 1 Then Exit Sub

                Dim C As Cell = Nothing
                Dim QTC As QueryTableCell = Nothing

                For iRange = 0 To GridQueryResults_MULTI.GetSelections.Length - 1

                    ' Despite their names, nSelRowMax receives the smaller row index and
                    ' nSelRowMin the larger, so the row loop below always runs upward. Columns are
                    ' ordered the usual way.
                    If GridQueryResults_MULTI.GetSelections(iRange).r1 > GridQueryResults_MULTI.GetSelections(iRange).r2 Then
                        nSelRowMax = GridQueryResults_MULTI.GetSelections(iRange).r2
                        nSelRowMin = GridQueryResults_MULTI.GetSelections(iRange).r1
                    Else
                        nSelRowMax = GridQueryResults_MULTI.GetSelections(iRange).r1
                        nSelRowMin = GridQueryResults_MULTI.GetSelections(iRange).r2
                    End If

                    If GridQueryResults_MULTI.GetSelections(iRange).c1 > GridQueryResults_MULTI.GetSelections(iRange).c2 Then
                        nSelColMin = GridQueryResults_MULTI.GetSelections(iRange).c2
                        nSelColMax = GridQueryResults_MULTI.GetSelections(iRange).c1
                    Else
                        nSelColMin = GridQueryResults_MULTI.GetSelections(iRange).c1
                        nSelColMax = GridQueryResults_MULTI.GetSelections(iRange).c2
                    End If


                    ' A range with any negative bound, as reported when nothing is selected, is
                    ' skipped.
                    If nSelRowMax < 0 Or nSelRowMin < 0 Or nSelColMin < 0 Or nSelColMax < 0 Then
                        Continue For
                    End If

                    For iRow = nSelRowMax To nSelRowMin
                        For iColumn = nSelColMin To nSelColMax

                            Dim bCellIsContained As Boolean = False
                            ' A cell already inside an earlier range is skipped, so overlaps are
                            ' not counted twice; for ranges over rows 1-3 and 2-4 of one column,
                            ' rows 1 to 4 are counted once each.
                            For iSCount = 0 To iRange - 1
                                Dim _rang As C1.Win.C1FlexGrid.CellRange = GridQueryResults_MULTI.GetSelections(iSCount)
                                If _rang.Contains(iRow, iColumn) Then
                                    bCellIsContained = True
                                    Exit For
                                End If
                            Next

                            If bCellIsContained = True Then Continue For

                            ' Outside total-only mode, values come from ADOMD Cell objects stored
                            ' as UserData; in total-only mode they come from QueryTableCell
                            ' objects.
                            If DisplayMode <> DisplayModeEnum.TotalOnly Then

                                ' Only visible rows whose UserData is exactly a Cell are summed
                                ' here, because the GetType Is test excludes derived types.
                                If (GridQueryControl.GetUserData(iRow, iColumn) IsNot Nothing) AndAlso (GridQueryControl.Rows(iRow).Visible) AndAlso (GridQueryControl.GetUserData(iRow, iColumn).GetType Is GetType(Cell)) Then
                                    C = _
                                    CType(GridQueryControl.GetUserData(iRow, iColumn), Microsoft.AnalysisServices.AdomdClient.Cell)


                                    Try

                                        Dim QT As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = QueryTableResult.GetFastQueryMeasure(GridQueryControl, iRow, iColumn)

                                        ' With no measure, or with a measure drawn as a mini graph
                                        ' of non-zero type, Exit For leaves the column loop, so
                                        ' this cell and the rest of the row's columns are neither
                                        ' summed nor counted.
                                        If QT Is Nothing Then
                                            Exit For
                                        End If

                                        ' When mini graphs are active and the measure has display
                                        ' settings, a merged row or column display takes the
                                        ' grid's shown value from GetData, while an unmerged one
                                        ' takes Cell.Value.
                                        If MiniGraph.Active AndAlso QT.Display IsNot Nothing Then

                                            If (QT.Display.MergeRows = True Or QT.Display.MergeColumns = True) AndAlso QT.Display.MiniGraphType = 0 Then
                                                selectedValueAvgNumerator = GridQueryControl.GetData(iRow, iColumn)
                                            ElseIf QT.Display.MiniGraphType = 0 Then
                                                selectedValueAvgNumerator = C.Value
                                            Else
                                                Exit For
                                            End If
                                        Else
                                            selectedValueAvgNumerator = C.Value
                                        End If

                                        ' Only the first measure reached sets the format; later
                                        ' cells are shown in it too, even if their measures use
                                        ' other formats.
                                        If bFormatSet = False Then
                                            sFormatCode = QT.FormatStringToUse
                                            bFormatSet = True
                                        End If

                                    Catch ex As Exception

                                    End Try

                                    ' If the conversion above throws, whatever was assigned before
                                    ' the error is still added and the cell is still counted.
                                    selectedValueSum += selectedValueAvgNumerator

                                    C = Nothing
                                    selectedValueAvgNumerator = 0

                                ElseIf (QueryTableResult.DoIHaveColNumbers) AndAlso (GridQueryControl.GetUserData(iRow, iColumn) Is Nothing) AndAlso (GridQueryControl.Rows(iRow).Visible) Then

                                    ' With a column-number row, cells without UserData are
                                    ' evaluated through MultiSelectFlexGrid.Evaluate. When mini
                                    ' graphs are active nothing is evaluated, so such a cell adds
                                    ' 0 yet is still counted.
                                    Try
                                        If MiniGraph.Active Then
                                        Else

                                            Try

                                                selectedValueAvgNumerator = CType(CType(GridQueryResults, GarroTix.WinForms.MultiSelectFlexGrid).Evaluate(iRow, iColumn), Double)

                                            Catch ex As Exception
                                                'Errors found in this part of code may be ignored because this part of event handler is responsible for statusbar text update only
                                            End Try
                                        End If

                                    Catch ex As Exception
                                        'Errors found in this part of code may be ignored because this part of event handler is responsible for statusbar text update only
                                    End Try
                                    selectedValueSum += selectedValueAvgNumerator

                                    C = Nothing
                                    selectedValueAvgNumerator = 0

                                Else
                                    ' Cells that are neither value cells nor evaluable free cells
                                    ' are left out of the count.
                                    Continue For
                                End If
                            Else

                                'total only mode
                                If (GridQueryControl.GetUserData(iRow, iColumn) IsNot Nothing) AndAlso (GridQueryControl.Rows(iRow).Visible) AndAlso (GridQueryControl.GetUserData(iRow, iColumn).GetType Is GetType(QueryTableCell)) Then
                                    ' In total-only mode the value is the cell's ValueOriginal,
                                    ' and the format comes from GetFullQueryMeasure, which takes
                                    ' the column before the row.
                                    QTC = CType(GridQueryControl.GetUserData(iRow, iColumn), QueryTableCell)
                                    Try

                                        selectedValueAvgNumerator = QTC.ValueOriginal
                                        If bFormatSet = False Then
                                            Dim QT As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = QueryTableResult.GetFullQueryMeasure(GridQueryControl, iColumn, iRow)
                                            sFormatCode = QT.FormatStringToUse
                                            bFormatSet = True
                                        End If

                                    Catch ex As Exception

                                    End Try

                                    selectedValueSum += selectedValueAvgNumerator
                                    QTC = Nothing

                                    selectedValueAvgNumerator = 0
                                Else
                                    Continue For
                                End If

                            End If

                            ' Reached only for cells whose value was added, so the count matches
                            ' the number of contributing cells.
                            selectedValueCount += 1
                        Next
                    Next

                Next

                ' The sum is formatted before the count is checked; when no cell was counted, the
                ' CellInfo text is cleared instead of dividing by zero.
                ValueStr = selectedValueSum.ToString(sFormatCode)
                If selectedValueCount > 0 Then
                    selectedValueAvg = selectedValueSum / selectedValueCount
                Else
                    OnPropertyChanged(PropertyEnum.CellInfo, "")
                    Exit Sub
                End If

                ValueAvgStr = selectedValueAvg.ToString(sFormatCode)

                ValueCountStr = selectedValueCount.ToString("#,#0")

                ' Average, count and sum follow their localized labels in that order, separated by
                ' two spaces, and the count is shown without decimals.
                OnPropertyChanged(PropertyEnum.CellInfo, My.Resources.CubePlayerLocalization.Z0043_AVG & ": " & ValueAvgStr & "  " & My.Resources.CubePlayerLocalization.Z0043_COUNT & ": " & ValueCountStr & "  " & My.Resources.CubePlayerLocalization.Z0043_SUM & ": " & ValueStr)

            Catch ex As Exception
                GarroTix.Utility.Ostalo.E(ex)
            End Try


        End Sub


    End Class

End Namespace
