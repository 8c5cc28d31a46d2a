' Runs the event handling for the cube player's results grid. Owner drawing gives numeric data
' cells a horizontal bar sized against the measure's maximum value. The resize handlers track a
' column drag and show its width in a tooltip, using the shared fields _colResize, _startX and
' _tip. After a filter, the grid's filter definition is copied into the table style store. In-cell
' editing works through shared fields: EditorDataCollect snapshots the caret and selection for
' KeyDownEdit, StartEdit and SetupEditor save the undo text and alignment, and Escape restores
' them.
Imports GarroTix.Orion
Imports GarroTix.Utility
Imports GarroTix.Orion.Core

Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Common.Definitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Adomd.Constants
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.WinForms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid
Imports System.ComponentModel
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Adomd
Imports GarroTix.MiniGraph
Imports GarroTix.Orion.Solution


Namespace Controls.MSOlap80.InteropAdomd

    ''' <summary>
    ''' Used for showing cube data
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


        ''' <summary>
        ''' Chooses one of several drawing paths for each cell. With MiniGraph active, the grid is
        ''' in chart mode or no bars are wanted, the method returns early. Otherwise it paints a bar
        ''' behind the cell content for numeric measures.
        ''' </summary>
        Private Sub _flex_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.OwnerDrawCellEventArgs) Handles GridQueryResults_MULTI.OwnerDrawCell

            Dim dValue As Double
            Dim qmMeasure As QueryMeasure
            Dim cCell As Cell
            Dim tcCell As QueryTableCell

            Try

                ' With MiniGraph active the method always exits inside this block. Default drawing
                ' is called only outside OLAPOnly mode, and only when the cell's measure has no
                ' Display settings or its mini-graph type is Bar.
                If MiniGraph.Active Then
                    If DisplayMode <> DisplayModeEnum.OLAPOnly Then
                        qmMeasure = QueryTableResult.GetFastQueryMeasure(GridQueryControl, e.Row, e.Col)

                        ' No measure maps to this row and column, so nothing is drawn here.
                        If qmMeasure Is Nothing Then Exit Sub

                        If Not qmMeasure.Display Is Nothing Then
                            If qmMeasure.Display.MiniGraphType = Global.GarroTix.MiniGraph.MiniGraphType.Bar Then
                                e.DrawCell()
                            End If
                        Else
                            e.DrawCell()
                        End If
                    End If

                    Exit Sub
                End If

                ' Chart result mode switches the grid back to normal drawing, so later paints no
                ' longer raise this owner-draw path.
                If QueryTableResult.ResultsMode = GridResultsModeEnum.ResultsActiveXMSChart Then
                    GridQueryControl.DrawMode = C1.Win.C1FlexGrid.DrawModeEnum.Normal

                    Exit Sub

                End If

                ' Without bars, only cells inside the data area get default drawing, and the
                ' handler returns either way. For example, with FixedRowCount 2 and RowCount 10,
                ' the data rows are 2 through 11, and row 12 is skipped.
                If Not QueryTableResult.bDoWeHaveBars Then

                    Dim CellToDraw As Integer

                    If e.Row < QueryTableResult.FixedRowCount OrElse _
                                e.Row >= QueryTableResult.FixedRowCount + QueryTableResult.RowCount OrElse _
                                e.Col < QueryTableResult.FixedColumnCount OrElse _
                                e.Col >= QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount Then
                        Return
                    Else
                        CellToDraw = 1
                    End If

                    If CellToDraw Then
                        e.DrawCell()
                    End If
                    Return

                End If

            Catch ex As System.Exception
                ' Errors in the checks above are reported, but execution then falls through to the
                ' bar-drawing code below rather than returning.
                Ostalo.E(ex)
            End Try


            Dim RektoReturn As Integer

            ' The bar path needs both user data attached to the cell and a position inside the
            ' data area. Header cells and cells without user data are left alone.
            If GridQueryControl.GetUserData(e.Row, e.Col) Is Nothing OrElse _
            e.Row < QueryTableResult.FixedRowCount OrElse _
            e.Row >= QueryTableResult.FixedRowCount + QueryTableResult.RowCount OrElse _
            e.Col < QueryTableResult.FixedColumnCount OrElse _
            e.Col >= QueryTableResult.FixedColumnCount + QueryTableResult.ColumnCount Then
                Return
            Else
                RektoReturn = 1
            End If


            If RektoReturn Then

                ' If no entry in QueryMeasures matches the measure name, the index stays 0 and the
                ' first colour pair is used.
                Dim nCellDrawMeasureNum As Integer = 0
                Dim ddMaxValue As Double = 0
                Dim sCellDrawMeasureName As String = ""
                qmMeasure = QueryTableResult.GetFastQueryMeasure(GridQueryControl, e.Row, e.Col)
                If qmMeasure Is Nothing Then
                    Exit Sub
                End If

                ' Non-numeric measures never get a bar.
                If Not qmMeasure.IsNumeric Then Exit Sub

                sCellDrawMeasureName = qmMeasure.MeasureName
                ddMaxValue = qmMeasure.MeasureMaxValue


                ' The position of the first measure with the same name selects the bar colour, so
                ' every cell of one measure shares a colour.
                For ciCountThrough As Integer = 0 To QueryTableResult.QueryMeasures.Count - 1

                    If QueryTableResult.QueryMeasures(ciCountThrough).MeasureName = sCellDrawMeasureName Then
                        nCellDrawMeasureNum = ciCountThrough
                        Exit For
                    End If

                Next

                ' The value source depends on the display mode: Cell.Value outside OLAPOnly, or
                ' QueryTableCell.ValueOriginal in OLAPOnly. If the user data is of another type or
                ' the conversion throws, dValue keeps its default of 0 and the bar gets zero
                ' width.
                If DisplayMode <> DisplayModeEnum.OLAPOnly Then
                    If GridQueryControl.GetUserData(e.Row, e.Col).GetType Is GetType(Cell) Then
                        cCell = GridQueryControl.GetUserData(e.Row, e.Col)

                        Try
                            dValue = CDbl(cCell.Value)
                        Catch ex As System.Exception

                        End Try
                    End If
                Else
                    If GridQueryControl.GetUserData(e.Row, e.Col).GetType Is GetType(QueryTableCell) Then
                        tcCell = GridQueryControl.GetUserData(e.Row, e.Col)

                        Try
                            dValue = CDbl(tcCell.ValueOriginal)
                        Catch ex As System.Exception

                        End Try
                    End If
                End If

                Try
                    Dim rcMyRect As Rectangle

                    rcMyRect = e.Bounds

                    Dim dColPercentage As Double = GridQueryControl.Cols(e.Col).UserData
                    ' The bar width is the displayed column width scaled by value over the measure
                    ' maximum, while the height stays that of the cell bounds. For example, a
                    ' width of 120 with value 50 and maximum 200 gives Floor(30) = 30 pixels.
                    rcMyRect.Width = System.Math.Floor(GridQueryControl.Cols(e.Col).WidthDisplay * dValue / ddMaxValue)

                    ' Background and border are painted first, then the bar, and the content last
                    ' at the end, so the text stays on top of the bar.
                    e.DrawCell(C1.Win.C1FlexGrid.DrawCellFlags.Background Or DrawCellFlags.Border)

                    ' Wraps the measure index into 0..6 so that seven colour pairs repeat. For
                    ' example, index 9 becomes 2 and draws Salmon with MistyRose.
                    While nCellDrawMeasureNum > 6
                        nCellDrawMeasureNum -= 7
                    End While


                    ' Every colour pair uses the same steps: shrink the rectangle 2 pixels on each
                    ' side and fill the darker colour, then shrink 1 more pixel and fill the
                    ' lighter one, leaving a 1-pixel outline. A 30-pixel bar becomes 26 pixels
                    ' outer and 24 pixels inner.
                    If nCellDrawMeasureNum = 0 Then
                        rcMyRect.Inflate(-2, -2)
                        e.Graphics.FillRectangle(Brushes.Gold, rcMyRect)
                        rcMyRect.Inflate(-1, -1)
                        e.Graphics.FillRectangle(Brushes.LightGoldenrodYellow, rcMyRect)
                    ElseIf nCellDrawMeasureNum = 1 Then
                        rcMyRect.Inflate(-2, -2)
                        e.Graphics.FillRectangle(Brushes.LightSteelBlue, rcMyRect)
                        rcMyRect.Inflate(-1, -1)
                        e.Graphics.FillRectangle(Brushes.AliceBlue, rcMyRect)
                    ElseIf nCellDrawMeasureNum = 2 Then
                        rcMyRect.Inflate(-2, -2)
                        e.Graphics.FillRectangle(Brushes.Salmon, rcMyRect)
                        rcMyRect.Inflate(-1, -1)
                        e.Graphics.FillRectangle(Brushes.MistyRose, rcMyRect)
                    ElseIf nCellDrawMeasureNum = 3 Then
                        rcMyRect.Inflate(-2, -2)
                        e.Graphics.FillRectangle(Brushes.GreenYellow, rcMyRect)
                        rcMyRect.Inflate(-1, -1)
                        e.Graphics.FillRectangle(Brushes.Honeydew, rcMyRect)
                    ElseIf nCellDrawMeasureNum = 4 Then
                        rcMyRect.Inflate(-2, -2)
                        e.Graphics.FillRectangle(Brushes.MediumPurple, rcMyRect)
                        rcMyRect.Inflate(-1, -1)
                        e.Graphics.FillRectangle(Brushes.Lavender, rcMyRect)
                    ElseIf nCellDrawMeasureNum = 5 Then
                        rcMyRect.Inflate(-2, -2)
                        e.Graphics.FillRectangle(Brushes.Cyan, rcMyRect)
                        rcMyRect.Inflate(-1, -1)
                        e.Graphics.FillRectangle(Brushes.LightCyan, rcMyRect)
                    ElseIf nCellDrawMeasureNum = 6 Then
                        rcMyRect.Inflate(-2, -2)
                        e.Graphics.FillRectangle(Brushes.Green, rcMyRect)
                        rcMyRect.Inflate(-1, -1)
                        e.Graphics.FillRectangle(Brushes.MintCream, rcMyRect)
                    End If

                    ' Draws the cell text over the bar; without this step the content would be
                    ' hidden.
                    e.DrawCell(C1.Win.C1FlexGrid.DrawCellFlags.Content)


                Catch ex As System.Exception

                End Try
            End If
        End Sub

        ''' <summary>
        ''' Starts tracking only for a left-button drag. For any other button, _colResize keeps its
        ''' previous value, so no width tooltip appears. The start X is in screen coordinates, like
        ''' the reads in MouseMove.
        ''' </summary>
        Private Sub _flex_BeforeResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.BeforeResizeColumn


            If Control.MouseButtons <> MouseButtons.Left Then
                Exit Sub
            End If

            _colResize = e.Col
            _startX = Control.MousePosition.X
        End Sub

        Private Sub _flex_AfterResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.AfterResizeColumn
            ' A value of -1 means no resize is being tracked. The final width is written to the
            ' console, then tracking is reset and the tooltip text is cleared.
            If _colResize > -1 Then
                Console.WriteLine("col[{0}].width is now {1} pixels.", _
                    _colResize, GridQueryControl.Cols(_colResize).WidthDisplay)
                _colResize = -1
                ' The tooltip is created lazily, here or in MouseMove, whichever runs first.
                If _tip Is Nothing Then _tip = New ToolTip
                _tip.SetToolTip(GridQueryControl, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' While a resize is tracked, the tooltip shows the column's displayed width plus the
        ''' horizontal mouse movement since the start, clamped at 0. For example, width 80, start X
        ''' 500 and current X 530 give "110 pixels".
        ''' </summary>
        Private Sub _flex_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles GridQueryResults_MULTI.MouseMove
            Try
                ' show column being resized and the new value in pixels
                If _colResize > -1 Then
                    Dim wid As Integer
                    If _tip Is Nothing Then _tip = New ToolTip
                    ' A default cursor during tracking means the resize is no longer under way, so
                    ' tracking stops and the tooltip is cleared.
                    If GridQueryControl.Cursor = Cursors.Default Then
                        _colResize = -1
                        _tip.SetToolTip(GridQueryControl, Nothing)
                        Exit Sub
                    End If
                    wid = GridQueryControl.Cols(_colResize).WidthDisplay
                    wid += Control.MousePosition.X - _startX
                    If wid < 0 Then wid = 0
                    Dim tip As String = String.Format("{0} pixels", wid)
                    ' The tooltip is set only when its text changes, which avoids resetting it on
                    ' every mouse move.
                    If tip <> _tip.GetToolTip(GridQueryControl) Then _
                        _tip.SetToolTip(GridQueryControl, tip)
                End If
            Catch ex As System.Exception
            End Try
        End Sub

#Region "Filters"
        ''' <summary>
        ''' While FilterBlockChange is True, assignments are ignored. Otherwise the value is stored
        ''' and, if a style store exists, written to it under the key "TableFilterDefinition".
        ''' </summary>
        Public Property FilterDefinitoin() As String
            Get
                Return mvarFilterDefinition
            End Get
            Set(ByVal Value As String)
                If Not FilterBlockChange Then
                    mvarFilterDefinition = Value
                    If Not IQueryTableStyle Is Nothing Then IQueryTableStyle.SetValue("TableFilterDefinition", FilterDefinitoin)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Acts as a guard flag that blocks updates to FilterDefinitoin while it is True.
        ''' </summary>
        Public Property FilterBlockChange() As Boolean
            Get
                Return mvarFilterBlockChange
            End Get
            Set(ByVal Value As Boolean)
                mvarFilterBlockChange = Value
            End Set
        End Property


        Private Sub GridQueryResults_MULTI_AfterFilter(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridQueryResults_MULTI.AfterFilter
            Dim example As String = "<ColumnFilters>" & _
                                    "<ColumnFilter ColumnIndex=" & Chr(34) & "1" & Chr(34) & ">" & _
                                    "<ValueFilter>" & _
                                    "<ShowValues>" & _
                                    "<Value Value=" & Chr(34) & "· Drink" & Chr(34) & " />" & _
                                    "</ShowValues>" & _
                                    "</ValueFilter>" & _
                                    "</ColumnFilter>" & _
                                    "<ColumnFilter ColumnIndex=" & Chr(34) & "5" & Chr(34) & " ColumnName=" & Chr(34) & "SafeIndex_3" & Chr(34) & ">" & _
                                    "<ValueFilter>" & _
                                    "<ShowValues>" & _
                                    "<Value Value=" & Chr(34) & "9344635.5784" & Chr(34) & " />" & _
                                    "<Value Value=" & Chr(34) & "15525112.4279" & Chr(34) & " />" & _
                                    "</ShowValues>" & _
                                    "</ValueFilter>" & _
                                    "</ColumnFilter>" & _
                                    "<ColumnFilter ColumnIndex=" & Chr(34) & "8" & Chr(34) & " ColumnName=" & Chr(34) & "SafeIndex_6" & Chr(34) & ">" & _
                                    "<ValueFilter>" & _
                                    "<ShowValues>" & _
                                    "<Value Value=" & Chr(34) & "442048" & Chr(34) & " />" & _
                                    "</ShowValues>" & _
                                    "</ValueFilter>" & _
                                    "</ColumnFilter>" & _
                                    "</ColumnFilters>"

            ' Assigning through the property rather than the field means FilterBlockChange can
            ' suppress the update, and the style store receives the new definition.
            Me.FilterDefinitoin = CType(sender, MultiSelectFlexGrid).FilterDefinition

            ' Clears FitsPass after each filter change.
            FitsPass = False
        End Sub

        Private Sub GridQueryResults_MULTI_BeforeFilter(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles GridQueryResults_MULTI.BeforeFilter
            Dim temp As String = ""
        End Sub

#End Region


#Region "Editor Code"

        ''' <summary>
        ''' Refreshes the editor snapshot on every key press typed into the grid.
        ''' </summary>
        Private Sub GridQueryResults_MULTI_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles GridQueryResults_MULTI.KeyPress
            Dim temp As String = ""

            EditorDataCollect()

        End Sub

        Private Sub GridQueryResults_MULTI_KeyPressEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.KeyPressEditEventArgs) Handles GridQueryResults_MULTI.KeyPressEdit
            Dim temp As String = ""
            EditorDataCollect()

        End Sub

        ''' <summary>
        ''' Copies the editor's caret position, selection length, selected text and full text into
        ''' fields that KeyDownEdit tests. It acts only when an editor exists. If the cast to
        ''' TextBoxBase fails, the exception is swallowed and the previous snapshot remains.
        ''' </summary>
        Private Sub EditorDataCollect()
            Try
                If Not GridQueryControl.Editor Is Nothing Then

                    cursorPosition = DirectCast(GridQueryControl.Editor, TextBoxBase).SelectionStart
                    selectionLenght = DirectCast(GridQueryControl.Editor, TextBoxBase).SelectionLength
                    selectedText = DirectCast(GridQueryControl.Editor, TextBoxBase).SelectedText
                    editorText = DirectCast(GridQueryControl.Editor, TextBoxBase).Text

                End If
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Marks an edit as under way and records its cell. On the first pass it saves the current
        ''' alignment, then forces LeftCenter for editing; Escape in KeyDownEdit restores the saved
        ''' value.
        ''' </summary>
        Private Sub GridQueryResults_MULTI_StartEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles GridQueryResults_MULTI.StartEdit
            Dim temp As String = ""
            DoWeEdit = True
            EditingCol = e.Col
            EditingRow = e.Row
            If EditorFirstPass Then
                EditorTextAlign = GridQueryControl.GetCellStyle(EditingRow, EditingCol).TextAlign
            End If
            GridQueryControl.GetCellStyle(EditingRow, EditingCol).TextAlign = TextAlignEnum.LeftCenter
        End Sub

        Private Sub GridQueryResults_MULTI_SetupEditor(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.SetupEditor
            Dim temp As String = ""
            ' On the first pass only, this saves the editor text that Escape puts back, and reads
            ' the cell alignment again, overwriting the value taken in StartEdit. Clearing
            ' EditorFirstPass keeps both saved values until Escape sets the flag again.
            If EditorFirstPass Then


                EditorTextForUndo = DirectCast(GridQueryControl.Editor, TextBoxBase).Text
                EditorFirstPass = False
                EditorTextAlign = GridQueryControl.GetCellStyle(EditingRow, EditingCol).TextAlign
            End If
            GridQueryControl.GetCellStyle(EditingRow, EditingCol).TextAlign = TextAlignEnum.LeftCenter

        End Sub

        Private Sub GridQueryResults_MULTI_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridQueryResults_MULTI.LostFocus

            Dim temp As String = ""

        End Sub

        ''' <summary>
        ''' The snapshot is taken before the key is applied, so cursorPosition and selectedText
        ''' describe the caret before this key press.
        ''' </summary>
        Private Sub GridQueryResults_MULTI_KeyDownEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.KeyEditEventArgs) Handles GridQueryResults_MULTI.KeyDownEdit

            EditorDataCollect()

            DirectCast(GridQueryControl.Editor, TextBoxBase).ScrollToCaret()

            ' Enter ends the edit and raises WriteToCell. Escape puts back the saved text and
            ' alignment, and sets EditorFirstPass again so the next edit captures fresh values.
            If e.KeyCode = System.Windows.Forms.Keys.Enter AndAlso DoWeEdit Then
                DoWeEdit = False
                WriteToCell = True
            ElseIf e.KeyCode = System.Windows.Forms.Keys.Escape AndAlso DoWeEdit Then
                DoWeEdit = False

                DirectCast(GridQueryControl.Editor, TextBoxBase).Text = EditorTextForUndo

                EditorFirstPass = True
                GridQueryControl.GetCellStyle(EditingRow, EditingCol).TextAlign = EditorTextAlign
            ElseIf e.KeyCode = System.Windows.Forms.Keys.A AndAlso e.Control Then

                DirectCast(GridQueryControl.Editor, TextBoxBase).SelectAll()
                e.Handled = True

            ElseIf e.KeyCode = System.Windows.Forms.Keys.Right AndAlso cursorPosition = editorText.Length AndAlso selectedText = "" Then
                e.Handled = True
            ElseIf e.KeyCode = System.Windows.Forms.Keys.Left AndAlso cursorPosition = 0 AndAlso selectedText = "" Then
                e.Handled = True
            ElseIf e.KeyCode = System.Windows.Forms.Keys.Right AndAlso cursorPosition = editorText.Length AndAlso selectedText <> "" Then
                e.Handled = True
            ElseIf e.KeyCode = System.Windows.Forms.Keys.Left AndAlso selectedText <> "" Then
                e.Handled = True
            ElseIf e.KeyCode = System.Windows.Forms.Keys.End Then
                DirectCast(GridQueryControl.Editor, TextBoxBase).SelectionStart = editorText.Length
            ElseIf e.KeyCode = System.Windows.Forms.Keys.Home Then
                DirectCast(GridQueryControl.Editor, TextBoxBase).SelectionStart = 0
            End If
        End Sub

        Private Sub GridQueryResults_MULTI_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridQueryResults_MULTI.SelChange
            Dim temp As String = ""

        End Sub

        Private Sub GridQueryResults_MULTI_LeaveEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.LeaveEdit
            Dim temp As String = ""
        End Sub

        Private Sub GridQueryResults_MULTI_ValidateEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles GridQueryResults_MULTI.ValidateEdit

        End Sub

        Private Sub GridQueryResults_MULTI_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridQueryResults_MULTI.TextChanged
            Dim temp As String = ""

        End Sub

        ''' <summary>
        ''' Refreshes the snapshot after the key takes effect, so the next KeyDownEdit sees the
        ''' current caret and selection.
        ''' </summary>
        Private Sub GridQueryResults_MULTI_KeyUpEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.KeyEditEventArgs) Handles GridQueryResults_MULTI.KeyUpEdit

            EditorDataCollect()


        End Sub

        Private Sub GridQueryResults_MULTI_RowColChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridQueryResults_MULTI.RowColChange

        End Sub

        Private Sub GridQueryResults_MULTI_MouseCaptureChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridQueryResults_MULTI.MouseCaptureChanged

        End Sub

        Private Sub GridQueryResults_MULTI_CellChanged(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GridQueryResults_MULTI.CellChanged
            Dim temp As String = ""
        End Sub

        ''' <summary>
        ''' Gives the grid focus whenever the mouse hovers over it.
        ''' </summary>
        Private Sub GridQueryResults_MULTI_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridQueryResults_MULTI.MouseHover
            Dim temp As String = ""
            Me.GridQueryControl.Select()

        End Sub

#Region "Threading"

#Region " Declarations for  threading"


        ''' <summary>
        ''' This delegate type has a signature that carries a query's CellSet, the last error and an
        ''' internal-query flag.
        ''' </summary>
        Private Delegate Sub GUICellSet(MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet, MyLastError As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase, MyIsInternalQuery As Boolean)


        ''' <summary>
        ''' This delegate type carries only the internal-query flag.
        ''' </summary>
        Private Delegate Sub GUIUpdate(MyIsInternal As Boolean)

#End Region
#End Region
#End Region
    End Class

End Namespace
