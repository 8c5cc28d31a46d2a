' Custom drawing, column-resize feedback, frozen-column tracking, selection statistics and the
' notes dialog for the static report results grid. The owner-draw handler picks a drawing mode
' from the MiniGraph state, the result mode and whether bars are wanted; in bar mode it draws a
' proportional bar in a colour chosen per measure. The resize handlers share _colResize, _startX
' and _tip: BeforeResizeColumn records the column and starting mouse X, MouseMove shows the
' projected width in a tooltip, and AfterResizeColumn or a default cursor ends the resize. Each
' selection change first restyles the highlight, then CalculateSelection sums the selected cells
' and reports the result through OnPropertyChanged as CellInfo.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.MiniGraph
Imports GarroTix.Utility
Imports C1.Win.C1FlexGrid
Imports GarroTix.WinForms
Imports Microsoft.AnalysisServices.AdomdClient

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportTableSource
    Inherits CubePlayerStaticReportBaseSource

#Region " STATIC REPORT RESULTS GRID EVENTS "

#End Region


    ''' <summary>
    ''' Fires for every cell painted by the multi grid. Each early branch either draws the cell
    ''' itself or returns without drawing; only the bar mode reaches the code after the Try block.
    ''' </summary>
    Private Sub _flex_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles GridQueryResults_MULTI.OwnerDrawCell
        If Me.QueryStaticResult Is Nothing Then Exit Sub
        Try

            'NO BARS, BUT HIGHLIGHT SELECTED CELLS

            If Me.MiniGraph.Active Then
                ' With MiniGraph active, this handler draws a cell itself only when its measure
                ' has no Display settings or its MiniGraphType is None.
                If DisplayMode <> DisplayModeEnum.DoNotDisplayCellResults Then
                    Dim mes As QueryMeasure = QueryStaticResult.GetFastQueryMeasure(GridQueryControl, e.Row, e.Col)
                    If mes Is Nothing Then Exit Sub
                    If mes.Display IsNot Nothing Then
                        If mes.Display.MiniGraphType = MiniGraphType.None Then
                            e.DrawCell()
                        End If
                    Else
                        e.DrawCell()
                    End If
                End If
                Exit Sub
            End If


            ' Switching DrawMode to Normal stops the grid from raising OwnerDrawCell for SQL query
            ' string results.
            If Me.QueryStaticResult.ResultsMode = GridResultsModeEnum.SqlQueryString Then
                Me.GridQueryControl.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.Normal
                Exit Sub
            End If


            ' Without bars, only cells inside the data area (past the fixed rows and columns and
            ' within RowCount by ColumnCount) are drawn here in full.
            If Me.QueryStaticResult.bDoWeHaveBars = False Then
                If e.Row >= Me.QueryStaticResult.FixedRowCount AndAlso e.Row < Me.QueryStaticResult.FixedRowCount + Me.QueryStaticResult.RowCount AndAlso _
                     e.Col >= Me.QueryStaticResult.FixedColumnCount AndAlso e.Col < Me.QueryStaticResult.FixedColumnCount + Me.QueryStaticResult.ColumnCount Then
                    e.DrawCell()
                End If
                Exit Sub
            End If
        Catch ex As Exception
            ' The error is logged but not rethrown, so execution continues into the bar-drawing
            ' code below.
            Ostalo.E(ex)
        End Try

        'BARS BUT ONLY ON MEASURES

        If GridQueryControl.GetUserData(e.Row, e.Col) IsNot Nothing AndAlso e.Row >= Me.QueryStaticResult.FixedRowCount AndAlso e.Row < Me.QueryStaticResult.FixedRowCount + Me.QueryStaticResult.RowCount AndAlso _
                e.Col >= Me.QueryStaticResult.FixedColumnCount AndAlso e.Col < Me.QueryStaticResult.FixedColumnCount + Me.QueryStaticResult.ColumnCount Then

            ' val stays 0 if the cell holds no QueryStaticReportCell or its value cannot be
            ' converted, which yields a zero-width bar.
            Dim val As Double = 0
            Dim myTitle As String = ""

            'NOW, NEED TO KNOW WHICH COLUMN (SINCE MANY MEASURES)

            Dim cc As Integer = 0

            Dim mes As QueryMeasure = QueryStaticResult.GetFastQueryMeasure(GridQueryControl, e.Row, e.Col)
            If mes Is Nothing Then Exit Sub
            ' Bars are drawn only for numeric measures; other cells are left untouched by this
            ' handler.
            If mes.IsNumeric = False Then Exit Sub

            myTitle = mes.MeasureName
            ' The bar is scaled against the measure's maximum value, so the largest value fills
            ' the whole column width.
            Dim maxV As Double = mes.MeasureMaxValue

            ' cc becomes the position of the first measure with the same name; if none matches it
            ' stays 0 and the gold colour pair is used.
            For i = 0 To QueryStaticResult.QueryMeasures.Count - 1
                If QueryStaticResult.QueryMeasures(i).MeasureName = myTitle Then
                    cc = i
                    Exit For
                End If
            Next

            If GridQueryControl.GetUserData(e.Row, e.Col).GetType Is GetType(QueryStaticReportCell) Then
                Dim myC As QueryStaticReportCell = CType(GridQueryControl.GetUserData(e.Row, e.Col), QueryStaticReportCell)
                Try
                    val = CType(myC.CellValue, Double)
                Catch ex As Exception
                End Try
            End If

            Try
                Dim r As Rectangle = e.Bounds
                Dim myStart As Double = CType(GridQueryControl.Cols(e.Col).UserData, Double)
                ' Bar width is the column's display width times val over maxV, rounded down. For
                ' example, a 120 pixel column with val 30 and maxV 60 gives a 60 pixel bar.
                r.Width = System.Math.Floor(GridQueryControl.Cols(e.Col).WidthDisplay * val / maxV)


                ' Background and border are drawn first, the bar next, and the content last, so
                ' the cell text stays visible on top of the bar.
                e.DrawCell(DrawCellFlags.Background Or DrawCellFlags.Border)

                ' Reduces the measure index modulo 7 so the seven colour pairs repeat. For
                ' example, the measure at index 9 becomes 2 and is drawn in Salmon and MistyRose.
                Do While cc > 6
                    cc = cc - 7
                Loop

                If cc = 0 Then
                    ' Each pair shrinks the rectangle by 2 pixels and fills it with the darker
                    ' colour, then shrinks it by 1 more and fills it with the lighter one, leaving
                    ' a 1 pixel darker outline around the bar.
                    r.Inflate(-2, -2)
                    e.Graphics.FillRectangle(Brushes.Gold, r)
                    r.Inflate(-1, -1)
                    e.Graphics.FillRectangle(Brushes.LightGoldenrodYellow, r)
                ElseIf cc = 1 Then
                    r.Inflate(-2, -2)
                    e.Graphics.FillRectangle(Brushes.LightSteelBlue, r)
                    r.Inflate(-1, -1)
                    e.Graphics.FillRectangle(Brushes.AliceBlue, r)
                ElseIf cc = 2 Then
                    r.Inflate(-2, -2)
                    e.Graphics.FillRectangle(Brushes.Salmon, r)
                    r.Inflate(-1, -1)
                    e.Graphics.FillRectangle(Brushes.MistyRose, r)
                ElseIf cc = 3 Then
                    r.Inflate(-2, -2)
                    e.Graphics.FillRectangle(Brushes.GreenYellow, r)
                    r.Inflate(-1, -1)
                    e.Graphics.FillRectangle(Brushes.Honeydew, r)
                ElseIf cc = 4 Then
                    r.Inflate(-2, -2)
                    e.Graphics.FillRectangle(Brushes.MediumPurple, r)
                    r.Inflate(-1, -1)
                    e.Graphics.FillRectangle(Brushes.Lavender, r)
                ElseIf cc = 5 Then
                    r.Inflate(-2, -2)
                    e.Graphics.FillRectangle(Brushes.Cyan, r)
                    r.Inflate(-1, -1)
                    e.Graphics.FillRectangle(Brushes.LightCyan, r)
                ElseIf cc = 6 Then
                    r.Inflate(-2, -2)
                    e.Graphics.FillRectangle(Brushes.Green, r)
                    r.Inflate(-1, -1)
                    e.Graphics.FillRectangle(Brushes.MintCream, r)
                End If
                ' Any failure while drawing the bar, such as an out-of-range width, is swallowed,
                ' so that cell is left partly drawn or undrawn.
                e.DrawCell(DrawCellFlags.Content)
            Catch ex As Exception
            End Try


        End If

    End Sub

    ''' <summary>
    ''' Stores the grid's current frozen column count both in the table style settings, under the
    ''' keys shown, and on the result object.
    ''' </summary>
    Private Sub _Frozen_Columns(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.AfterFreezeColumn
        Me.IQueryTableStyle.SetValue("bDoWeHaveFrozenRows", True)
        Me.IQueryTableStyle.SetValue("iFrozenRowNumber", Me.GridQueryControl.Cols.Frozen)

        Me.QueryStaticResult.DoWeFrozenColumns = True
        Me.QueryStaticResult.NumberOfFrozenColumns = Me.GridQueryControl.Cols.Frozen

    End Sub

    ''' <summary>
    ''' The resize is tracked only when it is driven by the left mouse button. The start X is in
    ''' screen coordinates, matching what MouseMove compares against.
    ''' </summary>
    Private Sub _flex_BeforeResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.BeforeResizeColumn
        If Control.MouseButtons = MouseButtons.Left Then
            _colResize = e.Col
            _startX = Control.MousePosition.X
        End If
    End Sub

    ''' <summary>
    ''' _colResize is set back to -1, which is the marker MouseMove checks to mean that no resize is
    ''' in progress.
    ''' </summary>
    Private Sub _flex_AfterResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.AfterResizeColumn
        If _colResize > -1 Then
            Console.WriteLine("col[{0}].width is now {1} pixels.", _colResize, GridQueryControl.Cols(_colResize).WidthDisplay)
            _colResize = -1

            'CLEAR TOOLTIP.

            If _tip Is Nothing Then _tip = New ToolTip
            ' Passing Nothing removes the width tooltip left over from MouseMove.
            _tip.SetToolTip(GridQueryControl, Nothing)

        End If
    End Sub

    Private Sub _flex_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles GridQueryResults_MULTI.MouseMove
        Try
            ' Runs only between BeforeResizeColumn and the end of a resize.
            If _colResize > -1 Then

                Dim tipText As String
                Dim w As Integer

                If _tip Is Nothing Then _tip = New ToolTip

                ' if no longer resizing, remove tooltip.

                If GridQueryControl.Cursor = Cursors.Default Then
                    ' When the cursor is back to the default, the resize is treated as over even
                    ' if AfterResizeColumn has not fired.
                    _colResize = -1
                    _tip.SetToolTip(GridQueryControl, Nothing)
                    Exit Sub
                End If

                ' show new column size on tooltip.

                w = GridQueryControl.Cols(_colResize).WidthDisplay + (Control.MousePosition.X - _startX)
                ' The projected width is the current width plus the horizontal mouse travel since
                ' the resize started, clamped at 0. For example, width 100, start X 500 and mouse
                ' X 530 show "130 pixels".
                If w < 0 Then w = 0
                tipText = String.Format("{0} pixels", w)
                ' The tooltip is reset only when the text changes, not on every mouse move.
                If tipText <> _tip.GetToolTip(GridQueryControl) Then
                    _tip.SetToolTip(GridQueryControl, tipText)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The highlight colour is set before the statistics are computed, on every selection change.
    ''' </summary>
    Public Overridable Sub OnAfterSelChange(ByVal sender As Object, ByVal e As EventArgs) Handles GridQueryResults_MULTI.AfterSelChange
        Me.SetHighlightStyle()
        Me.CalculateSelection()
    End Sub

    ''' <summary>
    ''' Reports average, count and sum of the selected cells. It does so only when there is more
    ''' than one selection range or a single range covers more than one cell; otherwise it sends an
    ''' empty CellInfo.
    ''' </summary>
    Public Sub CalculateSelection()

        Try

            'WE CAN BE IN HERE ONLY WITHIN STATIC REPORTS....

            'LET'S SEE HOW MANY ARE SELECTED

            If GridQueryResults_MULTI.GetSelections.Length > 1 OrElse _
               (GridQueryResults_MULTI.GetSelections.Length = 1 AndAlso (GridQueryResults_MULTI.GetSelections(0).r1 <> GridQueryResults_MULTI.GetSelections(0).r2 Or _
                                                                         GridQueryResults_MULTI.GetSelections(0).c1 <> GridQueryResults_MULTI.GetSelections(0).c2)) Then


                Dim sum As Double = 0 : Dim cellvalue As Double = 0 : Dim average As Double = 0
                Dim count As Double = 0 : Dim sFormat As String = "#,#0.0000" : Dim gotFormatString As Boolean = False
                Dim startC As Integer = 0 : Dim startR As Integer = 0 : Dim endC As Integer = 0 : Dim endR As Integer = 0

                ' An empty grid exits without raising any CellInfo change, so the previous text
                ' stays shown.
                If GridQueryResults_MULTI.Rows.Count < 1 Or GridQueryResults_MULTI.Cols.Count < 1 Then Exit Sub

                For ijk As Integer = 0 To GridQueryResults_MULTI.GetSelections.Length - 1

                    'ONCE I HAVE THE SELECTION, I COLLECT THE FOLLOWING NECESSARY DATA:
                    '----------------------------------------------------------------
                    'COLLECT THE STARTING ROW, STARTING COLUMN AND ENDING ROW, ENDING COLUMN
                    'THEN, COUNTING ONE BY ONE: SUM(EACH CELL VALUE), AVERAGE, NUMBER OF CELLS (COUNT OF NON-EMPTY CELLS)
                    '(FORMAT OF ALL EXTRAcTED VALUES: BY DEFAULT, THE FOLLOWING (SEE ABOVE: sFormat = "#,#0.0000")
                    '--------------------------------------------------------------------------------------------------

                    If GridQueryResults_MULTI.GetSelections(ijk).r1 > GridQueryResults_MULTI.GetSelections(ijk).r2 Then
                        ' Range corners may be stored in either order, so start and end are
                        ' swapped as needed to loop upwards.
                        startR = GridQueryResults_MULTI.GetSelections(ijk).r2 : endR = GridQueryResults_MULTI.GetSelections(ijk).r1
                    Else
                        startR = GridQueryResults_MULTI.GetSelections(ijk).r1 : endR = GridQueryResults_MULTI.GetSelections(ijk).r2
                    End If
                    If GridQueryResults_MULTI.GetSelections(ijk).c1 > GridQueryResults_MULTI.GetSelections(ijk).c2 Then
                        startC = GridQueryResults_MULTI.GetSelections(ijk).c2 : endC = GridQueryResults_MULTI.GetSelections(ijk).c1
                    Else
                        startC = GridQueryResults_MULTI.GetSelections(ijk).c1 : endC = GridQueryResults_MULTI.GetSelections(ijk).c2
                    End If

                    ' Ranges with a negative index, such as a whole-row or whole-column marker,
                    ' are skipped entirely.
                    If startR < 0 Or startC < 0 Or endR < 0 Or endC < 0 Then Continue For

                    For I As Integer = startR To endR
                        For J As Integer = startC To endC

                            Dim isIN As Boolean = False

                            ' A cell that also lies in an earlier range is skipped, so overlapping
                            ' selections count each cell once.
                            For II As Integer = 0 To ijk - 1
                                If Me.GridQueryResults_MULTI.GetSelections(II).Contains(I, J) Then isIN = True : Exit For
                            Next

                            If isIN Then Continue For

                            ' Only visible rows whose user data is a QueryStaticReportCell are
                            ' counted; all other cells jump past the count.
                            If GridQueryControl.GetUserData(I, J) IsNot Nothing AndAlso Me.GridQueryControl.Rows(I).Visible AndAlso GridQueryControl.GetUserData(I, J).GetType Is GetType(QueryStaticReportCell) Then
                                Dim myC As QueryStaticReportCell = CType(GridQueryControl.GetUserData(I, J), QueryStaticReportCell)
                                Try

                                    'GET CELL VALUE -----------

                                    Dim mes As QueryMeasure = QueryStaticResult.GetFastQueryMeasure(GridQueryControl, I, J)
                                    ' Cells without a measure are neither summed nor counted.
                                    If mes Is Nothing Then GoTo nextCELL
                                    If Me.MiniGraph.Active AndAlso mes.Display IsNot Nothing Then
                                        ' With MiniGraph active, cells of merged rows or columns
                                        ' take their value from the grid's displayed text rather
                                        ' than from the cell object. Measures that show a mini
                                        ' graph are excluded.
                                        If mes.Display.MergeRows = True Or mes.Display.MergeColumns = True Then
                                            If mes.Display.MiniGraphType = MiniGraphType.None Then
                                                Dim str As String = CType(GridQueryControl.GetData(I, J), String)
                                                cellvalue = CType(str, Double)
                                            Else
                                                GoTo nextCELL
                                            End If
                                        Else
                                            If mes.Display.MiniGraphType = MiniGraphType.None Then
                                                cellvalue = CType(myC.CellValue, Double)
                                            Else
                                                GoTo nextCELL
                                            End If
                                        End If
                                    Else
                                        cellvalue = CType(myC.CellValue, Double)
                                    End If

                                    'ADD TO MAIN SUM...

                                    If gotFormatString = False Then
                                        ' The number format comes from the first cell that gets
                                        ' this far and is applied to all three figures, even when
                                        ' other measures are mixed in.
                                        sFormat = mes.FormatStringToUse
                                        gotFormatString = True
                                    End If
                                Catch ex As Exception
                                End Try
                                ' If conversion failed, cellvalue is still 0 here, so the cell
                                ' adds nothing to the sum but is still counted. For example, 10,
                                ' 20 and one unconvertible cell give sum 30, count 3 and average
                                ' 10.
                                sum = sum + cellvalue
                                ' cellvalue is reset after each cell so a failed conversion on the
                                ' next cell cannot reuse this value.
                                myC = Nothing : cellvalue = 0
                            Else
                                GoTo nextCELL
                            End If

                            count = count + 1 'COUNTING EACH CELL EXPRESSLY

nextCELL:
                        Next
                    Next
                Next

                Dim sumS As String = sum.ToString(sFormat)
                ' Average stays 0 when no cell was counted, avoiding a division by zero.
                If count > 0 Then average = sum / count
                Dim avgS As String = average.ToString(sFormat)
                Dim cntS As String = count.ToString("#,#0")

                ' Builds one status line from localized labels, in the order average, count, sum.
                OnPropertyChanged(PropertyEnum.CellInfo, My.Resources.CubePlayerLocalization.Z0043_AVG & ": " & avgS & "  " & My.Resources.CubePlayerLocalization.Z0043_COUNT & ": " & cntS & "  " & My.Resources.CubePlayerLocalization.Z0043_SUM & ": " & sumS)

            Else
                Dim sSum As String = ""
                OnPropertyChanged(PropertyEnum.CellInfo, sSum)
            End If

        Catch ex As Exception
            Ostalo.E(ex)
        End Try

    End Sub

    Private Sub SetHighlightStyle()
        ' Both grids get the same opaque light-blue Highlight back colour, but only if they have a
        ' style named Highlight.
        If GridQueryResults.Styles IsNot Nothing Then
            If GridQueryResults.Styles.Item("Highlight") IsNot Nothing Then
                GridQueryResults.Styles.Item("Highlight").BackColor = Color.FromArgb(255, 180, 220, 254)
            End If
        End If
        If GridQueryResults_MULTI IsNot Nothing AndAlso GridQueryResults_MULTI.Styles IsNot Nothing Then
            If GridQueryResults_MULTI.Styles.Item("Highlight") IsNot Nothing Then
                GridQueryResults_MULTI.Styles.Item("Highlight").BackColor = Color.FromArgb(255, 180, 220, 254)
            End If
        End If
    End Sub

    Private Sub menuTableResultsDisplayAverage_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuTableResultsDisplayAverage.DropDownClosed
    End Sub

#Region " FOR NOTES "

    ''' <summary>
    ''' Shows the current query's note text in a modal notes dialog, or a message box when the style
    ''' says there is none.
    ''' </summary>
    Public Sub OnShowNotes(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim doWeHaveNotes As String = Me.IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes")
            ' Any value other than exactly "YES", including Nothing, counts as no notes.
            If doWeHaveNotes <> "YES" Then
                System.Windows.Forms.MessageBox.Show("Currently there is no available note to provide help for current query.", "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim f As New Dialogs.MSOlap80.InteropAdomd.FrmNotes("NOBUTTONS", "A", Nothing)
            f.ImageList16 = Me.ImageList16


            'I'LL TRY TO RETRIEVE THE NOTE FROM ACTIVE QUERY:

            '“DoWeHaveNotes” - attribute of type YES or NO, (used to avoid checking the NotesText variable)
            '“NotesText” - variable containing note text(available only and only if DoWeHaveNotes == YES)

            If Me.IQueryTableStyle.GetValue(Of String)("DoWeHaveNotes") = "YES" Then f.MeasureFormat = Me.IQueryTableStyle.GetValue(Of String)("NotesText") Else f.MeasureFormat = ""

            f.SetButtonIcons()

            ' ShowDialog blocks until the user closes the form; it is then closed and disposed
            ' explicitly because a modal form is not disposed on close.
            f.ShowDialog(Me)
            f.Close()
            f.Dispose() : f = Nothing

        Catch ex As Exception
        End Try
    End Sub


#End Region

End Class
End Namespace
