' Handles mouse-down on the multi-result grid and builds sums and tooltips from the grid's cell
' data. Mouse-down records the clicked row and column in several fields. A click inside a 16-pixel
' strip after a header cell's left margin goes to OnPivotMouseDown. Otherwise, while a formula is
' being edited, the clicked cell's address is spliced into the editor text at the saved cursor.
' After that the handler sets the sort flag and notifies the owning data source held in Tag.
' GetMeasureSum and GetMeasureSumbySeries walk the data rows or columns of GridQueryResults,
' adding the original values of numeric QueryTableCell user data. GetToolTip lists the cell's
' drill-down member captions, grouped by row and column axis, followed by its formatted value.
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid
Imports GarroTix.AdomdViewControl
Imports C1.Win.C1Input
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.WinForms
Imports GarroTix.Orion
Imports GarroTix.MiniGraph
Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

        ''' <summary>
        ''' Treats the MouseDown event of the GridQueryResult Control
        ''' </summary>
        Protected Overridable Sub OnGridQueryResultsMouseDown(ByVal sender As Object, _
                            ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridQueryResults_MULTI.MouseDown
            ' Position of Expand/Colapse control
            Dim MarqeurXPos As Integer
            ' Every failure in the handler that the inner Try does not catch goes to
            ' Orion.Utility.E and is not rethrown, so the grid's mouse event never sees an
            ' exception.
            Try
                Dim myGrid As C1.Win.C1FlexGrid.C1FlexGrid = Nothing
                MarqeurXPos = 0
                ' DirectCast throws when sender is not a C1FlexGrid, and the outer handler then
                ' catches that exception.
                myGrid = DirectCast(sender, C1FlexGrid)
                ' MouseRow and MouseCol are -1 when the pointer is not over a cell, which is why
                ' the hit tests below check for values above -1.
                Dim myRow As Integer = myGrid.MouseRow
                Dim myCol As Integer = myGrid.MouseCol
                ' The same position is copied into six members so that other members of the class
                ' can read the last clicked cell under any of those names.
                mvarMouseRow = myRow
                mvarMouseCol = myCol
                MouseR = mvarMouseRow
                MouseC = mvarMouseCol
                MouseRow = mvarMouseRow
                MouseCol = mvarMouseCol
                ' With no result table there is nothing to expand, edit or sort, but the clicked
                ' position has already been recorded.
                If QueryTableResult Is Nothing Then
                    Exit Sub
                End If
                ' Exceptions from the expand/collapse hit test are swallowed here, so a failure
                ' there still lets the edit, sort and panel steps below run.
                Try
                    If IsPivotTable Then
                        If mvarMouseRow > -1 AndAlso mvarMouseCol > -1 Then
                            ' In a pivot table both header areas count: row headers (data rows,
                            ' fixed columns) and column headers (fixed rows, data columns). The
                            ' hit zone is 16 pixels wide and starts at the cell's left edge plus
                            ' its left margin. Example: with cell X = 100 and margin 20, e.X
                            ' values from 120 to 136 inclusive hit.
                            If ((mvarMouseRow >= QueryTableResult.FixedRowCount AndAlso mvarMouseCol < QueryTableResult.FixedColumnCount) _
                                Or (mvarMouseRow < QueryTableResult.FixedRowCount AndAlso mvarMouseCol >= QueryTableResult.FixedColumnCount)) _
                                AndAlso GridQueryResults_MULTI.GetCellStyle(mvarMouseRow, mvarMouseCol) IsNot Nothing _
                                AndAlso GridQueryResults_MULTI.GetCellRect(mvarMouseRow, mvarMouseCol).X + GridQueryResults_MULTI.GetCellStyle(mvarMouseRow, mvarMouseCol).Margins.Left <= e.X _
                                AndAlso GridQueryResults_MULTI.GetCellRect(mvarMouseRow, mvarMouseCol).X + GridQueryResults_MULTI.GetCellStyle(mvarMouseRow, mvarMouseCol).Margins.Left + 16 >= e.X Then

                                Dim MyPos As Rectangle = GridQueryResults_MULTI.GetCellRect(mvarMouseRow, mvarMouseCol)
                                ' The flag is set before OnPivotMouseDown runs, and Exit Sub then
                                ' skips the editing, sort and panel steps for this click.
                                clickToExpandColapse = True
                                OnPivotMouseDown(mvarMouseRow, mvarMouseCol)

                                Exit Sub
                            End If
                        End If
                    ElseIf IsMixedTable Then
                        ' In a mixed table only the row-header area (data rows, fixed columns) has
                        ' the expand strip. Clicks on fixed-row column headers fall through to the
                        ' steps below.
                        If mvarMouseRow > -1 AndAlso mvarMouseCol > -1 Then
                            If mvarMouseRow >= QueryTableResult.FixedRowCount AndAlso mvarMouseCol < QueryTableResult.FixedColumnCount _
                                AndAlso GridQueryResults_MULTI.GetCellStyle(mvarMouseRow, mvarMouseCol) IsNot Nothing _
                                AndAlso GridQueryResults_MULTI.GetCellRect(mvarMouseRow, mvarMouseCol).X + GridQueryResults_MULTI.GetCellStyle(mvarMouseRow, mvarMouseCol).Margins.Left <= e.X _
                                AndAlso GridQueryResults_MULTI.GetCellRect(mvarMouseRow, mvarMouseCol).X + GridQueryResults_MULTI.GetCellStyle(mvarMouseRow, mvarMouseCol).Margins.Left + 16 >= e.X Then
                                Dim MyPos As Rectangle = GridQueryResults_MULTI.GetCellRect(mvarMouseRow, mvarMouseCol)
                                clickToExpandColapse = True
                                OnPivotMouseDown(mvarMouseRow, mvarMouseCol)
                                Exit Sub
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
                ' Inserting cell addresses into a formula happens only outside Designer mode and
                ' only when the result table has column numbers.
                If mvarDisplayMode <> DisplayModeEnum.Designer AndAlso QueryTableResult.DoIHaveColNumbers Then
                    ' The editor is reopened on the stored EditingRow/EditingCol, not on the
                    ' clicked cell. Nothing happens when an editor is already open or DoWeEdit is
                    ' False.
                    If GridQueryControl.Editor Is Nothing AndAlso DoWeEdit Then
                        GridQueryResults_MULTI.StartEditing(EditingRow, EditingCol)
                        If GridQueryControl.Editor IsNot Nothing Then
                            ' Clicking the cell being edited leaves the text unchanged. A click on
                            ' any other cell inserts that cell's address.
                            If EditingRow <> myRow Or EditingCol <> myCol Then
                                Dim strEd As String = editorText
                                ' At the end of the text the address is appended; otherwise it is
                                ' spliced in at cursorPosition. Example: text "=+B2" with
                                ' cursorPosition 1 and address "A1" becomes "=A1+B2". A
                                ' cursorPosition outside 0..Length makes Substring throw, and the
                                ' outer handler catches it.
                                If cursorPosition = editorText.Length Then
                                    editorText += CType(GridQueryControl, MultiSelectFlexGrid).GetAddress(myRow, myCol)
                                Else
                                    Dim stq As String = CType(GridQueryControl, MultiSelectFlexGrid).GetAddress(myRow, myCol)
                                    editorText = editorText.Substring(0, cursorPosition) + stq + editorText.Substring(cursorPosition, editorText.Length - cursorPosition)
                                End If
                                ' The rebuilt text goes back into the editor, and the caret is
                                ' placed just after the inserted address (cursorPosition plus the
                                ' address length). After that, the saved selectedText and
                                ' selectionLenght values are assigned.
                                CType(GridQueryControl.Editor, TextBoxBase).Text = editorText
                                CType(GridQueryControl.Editor, TextBoxBase).SelectionStart = cursorPosition + CType(GridQueryControl, MultiSelectFlexGrid).GetAddress(myRow, myCol).Length
                                CType(GridQueryControl.Editor, TextBoxBase).SelectedText = selectedText
                                CType(GridQueryControl.Editor, TextBoxBase).SelectionLength = selectionLenght

                            End If
                        End If
                    End If
                End If
                ' Sorting is enabled only when GridQueryResults shows the default cursor, so a
                ' click made under any other cursor does not sort.
                If GridQueryResults.Cursor = Cursors.Default Then
                    mvarPerFormsort = True
                Else
                    mvarPerFormsort = False
                End If
                ' Without a Tag there is no owning data source to notify.
                If Me.Tag Is Nothing Then
                    Exit Sub
                End If
                ' IsSubclassOf is strict: a Tag whose type is exactly
                ' CubePlayerMultiResultsDataSource fails this test, so only derived types are
                ' notified.
                If Me.Tag.GetType.IsSubclassOf(GetType(CubePlayerMultiResultsDataSource)) Then
                    CType(Me.Tag, CubePlayerMultiResultsDataSource).OnPanelChanged(True)

                    ' Table edition restrictions are reapplied after the owner has been told that
                    ' the panel changed.
                    SetTableEditionRestrictions()
                End If
            Catch ex As Exception
                Orion.Utility.E(ex)
            End Try
        End Sub


        ''' <summary>
        ''' Compute a SUM of a measure accross in function of a filter
        ''' </summary>
        Friend Sub GetMeasureSum(ByVal MySourceCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell, ByRef MyFound As Boolean, ByRef MySum As Double)
            ' MyFound is cleared first, so the early exits report "not found". MySum is left
            ' untouched on those exits, so callers should read it only when MyFound is True.
            MyFound = False
            If QueryTableResult.QueryMeasures Is Nothing Then
                Return
            End If
            If QueryTableResult.QueryMeasures.Count <= 0 Then
                Exit Sub
            End If
            ' The axis sets the scan direction. With measures on columns, the scan runs across the
            ' source cell's row; with measures on rows, it runs down the source cell's column.
            ' Only cells with the same measure are added.
            Select Case QueryTableResult.MeasuresAxisPosition
                Case TableAxisIndexEnum.Columns
                    MyFound = False
                    MySum = 0
                    With GridQueryResults
                        ' The bounds skip the fixed header columns and the trailing total columns,
                        ' so totals are not counted twice. Example: 2 fixed, 10 columns and 1 sum
                        ' column give Col = 2 to 8.
                        For Col As Integer = QueryTableResult.FixedColumnCount To .Cols.Count - QueryTableResult.SumColumnCount - 1
                            If .GetUserData(MySourceCell.CellRowOriginal, Col) IsNot Nothing Then
                                ' The exact type comparison skips user data whose type merely
                                ' derives from QueryTableCell.
                                If .GetUserData(MySourceCell.CellRowOriginal, Col).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then
                                    Dim Q1 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell

                                    Q1 = CType(.GetUserData(MySourceCell.CellRowOriginal, Col), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                                    ' Cells with another measure or a non-numeric value are
                                    ' skipped. If none qualify, MyFound stays False and MySum is
                                    ' 0.
                                    If Q1.CellMeasure.Equals(MySourceCell.CellMeasure) Then
                                        If Q1.IsNumericCell Then
                                            MyFound = True
                                            ' ValueOriginal is converted with CType, and this
                                            ' method has no handler, so a conversion failure
                                            ' reaches the caller.
                                            MySum += CType(Q1.ValueOriginal, Double)
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    End With
                Case TableAxisIndexEnum.Rows
                    MyFound = False
                    MySum = 0
                    With GridQueryResults
                        ' This mirrors the column branch along the other axis, skipping fixed
                        ' header rows and trailing total rows.
                        For Row As Integer = QueryTableResult.FixedRowCount To .Rows.Count - QueryTableResult.SumRowCount - 1
                            If .GetUserData(Row, MySourceCell.CellColumnOriginal) IsNot Nothing Then
                                If .GetUserData(Row, MySourceCell.CellColumnOriginal).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then
                                    Dim Q1 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
                                    Q1 = CType(.GetUserData(Row, MySourceCell.CellColumnOriginal), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                                    If Q1.CellMeasure.Equals(MySourceCell.CellMeasure) Then
                                        If Q1.IsNumericCell Then
                                            MyFound = True
                                            MySum += CType(Q1.ValueOriginal, Double)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End With
            End Select
        End Sub

        ''' <summary>
        ''' Compute a SUM of a measure accross in function of a filter
        ''' </summary>
        Friend Sub GetMeasureSumbySeries(ByVal MySourceCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell, ByRef MyFound As Boolean, ByRef MySum As Double)
            ' Same early-exit contract as GetMeasureSum: MyFound is False and MySum is left
            ' untouched.
            MyFound = False
            If QueryTableResult.QueryMeasures Is Nothing Then
                Return
            End If
            If QueryTableResult.QueryMeasures.Count <= 0 Then
                Exit Sub
            End If
            ' The direction is the reverse of GetMeasureSum. With measures on columns, it sums
            ' down the source cell's column. No measure comparison is made, so every numeric
            ' QueryTableCell in the series counts.
            Select Case QueryTableResult.MeasuresAxisPosition
                Case TableAxisIndexEnum.Columns
                    MyFound = False
                    MySum = 0
                    With GridQueryResults
                        ' Example: 1 fixed row, 12 rows and 2 sum rows give Row = 1 to 9.
                        For Row As Integer = QueryTableResult.FixedRowCount To .Rows.Count - QueryTableResult.SumRowCount - 1
                            ' AndAlso short-circuits, so GetType is called only on non-null user
                            ' data.
                            If .GetUserData(Row, MySourceCell.CellColumnOriginal) IsNot Nothing AndAlso _
                                .GetUserData(Row, MySourceCell.CellColumnOriginal).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then
                                Dim Q1 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
                                Q1 = CType(.GetUserData(Row, MySourceCell.CellColumnOriginal), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                                If Q1.IsNumericCell Then
                                    MyFound = True
                                    MySum += CType(Q1.ValueOriginal, Double)
                                End If
                            End If
                        Next
                    End With
                Case TableAxisIndexEnum.Rows
                    MyFound = False
                    MySum = 0
                    With GridQueryResults
                        ' With measures on rows, it sums across the source cell's row between the
                        ' fixed header columns and the trailing total columns.
                        For Col As Integer = QueryTableResult.FixedColumnCount To .Cols.Count - QueryTableResult.SumColumnCount - 1
                            If .GetUserData(MySourceCell.CellRowOriginal, Col) IsNot Nothing AndAlso _
                                .GetUserData(MySourceCell.CellRowOriginal, Col).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then
                                Dim Q1 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell

                                Q1 = CType(.GetUserData(MySourceCell.CellRowOriginal, Col), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                                If Q1.IsNumericCell Then
                                    MyFound = True
                                    MySum += CType(Q1.ValueOriginal, Double)
                                End If
                            End If
                        Next
                    End With
            End Select
        End Sub

        ''' <summary>
        ''' Fonction returns all hierarchies with related elements as a string
        ''' </summary>
        Friend Function GetToolTip(ByRef MyMember As Cell, ByVal MyRow As Integer, ByVal MyCol As Integer) As String
            ' Any exception while building the tooltip yields an empty string instead of failing
            ' the hover.
            Try
                Dim i As Integer
                Dim MuiserL As New QueryAdomdCellMembers
                Dim MyTranslatedCellMembers As New QueryAdomdCellMembers
                Dim actualMember As String
                Dim MyTooltip As String = ""
                Dim myLine As String
                ' The drill-down members of the cell are looked up through GridQueryControl, not
                ' through the grid whose cell is passed in MyMember.
                MuiserL = QueryTableResult.GetFastDrillDownElements(GridQueryControl, MyRow, MyCol, MyTranslatedCellMembers)
                Dim aMeasure As QueryMeasure = Nothing
                Dim hasMinigraph As Boolean = False
                Dim hasIndicator As Boolean = False
                ' The measure's display settings decide below whether the value line is shown.
                aMeasure = QueryTableResult.GetFastQueryMeasure(GridQueryControl, MyRow, MyCol)
                If aMeasure IsNot Nothing AndAlso aMeasure.Display IsNot Nothing Then
                    ' hasMinigraph is True for every graph type except None and IndicatorLine. As
                    ' a result, the value line is omitted for mini-graph measures.
                    If aMeasure.Display.MiniGraphType <> MiniGraphType.None AndAlso aMeasure.Display.MiniGraphType <> MiniGraphType.IndicatorLine Then
                        hasMinigraph = True
                    End If
                    If aMeasure.Display.MiniGraphType = MiniGraphType.IndicatorLine Or aMeasure.Display.MiniGraphType = MiniGraphType.IndicatorLine Then
                        hasIndicator = True
                    End If
                End If
                myLine = ""
                actualMember = ""
                ' Captions are sorted by axis and joined with "|" as a temporary separator.
                ' Members on any other axis are ignored.
                If MuiserL IsNot Nothing AndAlso MuiserL.Count > 0 Then
                    For i = 0 To MuiserL.Count - 1
                        Dim myMem As Member = MuiserL(i)
                        Select Case GetTableAxisIndex(myMem)
                            Case TableAxisIndexEnum.Rows
                                myLine = myLine & myMem.Caption & "|"
                            Case TableAxisIndexEnum.Columns
                                actualMember = actualMember & myMem.Caption & "|"
                        End Select
                    Next
                    ' The trailing "|" is trimmed and the localized header is prepended. Each "|"
                    ' then becomes a newline plus 12 spaces. Example: "2020|France" becomes the
                    ' header line followed by "            2020" and "            France". A
                    ' caption that itself contains "|" is split the same way.
                    If myLine <> "" Then
                        myLine = Microsoft.VisualBasic.Strings.Left(myLine, myLine.Length - 1)
                        myLine = My.Resources.CubePlayerLocalization.Z00003_ROWS & ":" & "|" & myLine
                        myLine = Replace(myLine, "|", vbNewLine & "            ")
                        MyTooltip = MyTooltip & myLine & vbNewLine
                    End If
                    ' Column members are formatted exactly like row members and appear after them.
                    If actualMember <> "" Then
                        actualMember = Microsoft.VisualBasic.Strings.Left(actualMember, actualMember.Length - 1)
                        actualMember = My.Resources.CubePlayerLocalization.Z00003_COLUMNS & ":" & "|" & actualMember
                        actualMember = Replace(actualMember, "|", vbNewLine & "            ")
                        MyTooltip = MyTooltip & actualMember & vbNewLine
                    End If
                End If
                ' The value section needs both a Cell and a non-null FormattedValue. The value
                ' follows its label on a new line with the same 12-space indent.
                If MyMember IsNot Nothing AndAlso MyMember.FormattedValue IsNot Nothing Then
                    If Not hasMinigraph Then
                        MyTooltip = MyTooltip & My.Resources.CubePlayerLocalization.Z00003_VALUES & ":" & vbNewLine & "            "
                        MyTooltip = MyTooltip & MyMember.FormattedValue
                    Else
                        If hasIndicator Then
                            MyTooltip = MyTooltip & My.Resources.CubePlayerLocalization.Z00003_VALUES & ":" & vbNewLine & "            "
                            MyTooltip = MyTooltip & MyMember.FormattedValue
                        End If
                    End If
                End If
                ' The result is empty when there are no members and no value line.
                Return MyTooltip
            Catch ex As Exception
                Return ""
            End Try
        End Function


    End Class
End Namespace
