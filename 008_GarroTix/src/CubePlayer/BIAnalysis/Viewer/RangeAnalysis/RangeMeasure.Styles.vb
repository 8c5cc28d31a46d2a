' The grid styling of the query view's range measure, as RangeMeasureStatic styles a static
' report's cells; the cell values are read as RangeRowMeasure reads them.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis
    Partial Public Class RangeMeasure

        ''' <summary>
        ''' Classifies one value cell against Me.Ranges and, when a selected range claims it, paints
        ''' the cell, writes a range label into the row's first column and recolors the rest of the
        ''' row. MyCalculation picks the bound rule: 1 takes Low &lt;= X &lt; High, and 2 takes Low
        ''' &lt; X &lt;= High. Any other number skips the range loop, so only the Max/Min checks
        ''' near the end can classify the cell. Ranges are tried in list order and the first match
        ''' wins.
        ''' </summary>
        Friend Sub SetStyle(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid,
                            ByVal MyRow As Integer,
                            ByVal MyColumn As Integer,
                            ByRef MyCellValue As Object,
                            Optional ByVal MyCalculation As Integer = 1)

            ' _Range is both the loop variable and the range picked by the Max/Min checks; nCount
            ' is that range's 1-based position, shown in the label.
            Dim _Range As Range
            Dim nColumn As Integer
            Dim oldStyle As C1.Win.C1FlexGrid.CellStyle
            Dim nCount As Integer
            Dim nCellValue As Double

            ' With no ranges there is nothing to match against, so the grid and row stay as they
            ' are.
            If Me.Ranges Is Nothing Then
                Exit Sub
            End If
            If Me.Ranges.Count <= 0 Then
                Exit Sub
            End If

            nCellValue = 0
            Try

                ' Only an exact boxed Double or a non-null report cell gives a value. Any other
                ' type, or a report cell flagged null, is classed as 0. A Nothing argument throws
                ' on GetType, and the empty catch ends the call with nothing styled.
                ' A Double, an ADOMD.NET Cell or a QueryTableCell, read as a range row reads it.
                Dim MyReader As New RangeRowMeasure(Me.QueryMeasure)
                MyReader.CellValue = MyCellValue
                nCellValue = MyReader.Value

                ' nCount rises for every range visited, selected or not, so the number in a label
                ' is the range's place in the full list. For example, the third range reads "- 3
                ' -" even if the first two are unselected.
                nCount = 0
                Select Case MyCalculation
                    Case 1


                        ' The bounds are half-open on the high side, so with adjacent ranges 0-10
                        ' and 10-20 a value of 10 goes to the second. A value inside no range runs
                        ' off the end of the loop and falls to the Max/Min checks after this
                        ' Select.
                        For Each _Range In Me.Ranges
                            nCount += 1
                            ' A selected range paints the row. An unselected one that holds the
                            ' value only records the match (see the Else branch).
                            If _Range.IsSelected Then
                                If nCellValue >= _Range.LowValue AndAlso nCellValue < _Range.HighValue Then
                                    ' If the grid has no style registered under the range's style
                                    ' name, nothing is done and the loop goes on, so a later
                                    ' overlapping range may still claim the value.
                                    If Not MySourceGrid.Styles(_Range.Style.Name) Is Nothing Then
                                        oldStyle = MySourceGrid.GetCellStyle(MyRow, MyColumn)
                                        MySourceGrid.SetCellStyle(MyRow, MyColumn, MySourceGrid.Styles(_Range.Style.Name))
                                        _Range.IsFound = True
                                        ' The row's RangeRow must be recorded before
                                        ' UserData is replaced by the range a few lines below.
                                        ' After that the type test fails, so styling the same row
                                        ' again adds no duplicate to this range.
                                        If Not MySourceGrid.Rows(MyRow).UserData Is Nothing AndAlso MySourceGrid.Rows(MyRow).UserData.GetType Is GetType(RangeRow) Then
                                            _Range.RangeRows.Add(CType(MySourceGrid.Rows(MyRow).UserData, RangeRow))
                                        End If

                                        ' The row grows only when its shown height is under the
                                        ' style's font height, and then becomes 2 pixels taller
                                        ' than the font. For example, a 16-high font on a 15-high
                                        ' row gives 18.
                                        If MySourceGrid.Rows(MyRow).HeightDisplay < MySourceGrid.Styles(_Range.Style.Name).Font.Height Then
                                            MySourceGrid.Rows(MyRow).Height = MySourceGrid.Styles(_Range.Style.Name).Font.Height + 2
                                        End If
                                        ' Column 0 is shown because it carries the range label
                                        ' written below.
                                        MySourceGrid.Cols(0).Visible = True
                                        ' From here on, code reading this row's UserData finds the
                                        ' Range that claimed it, not the RangeRow it held before.
                                        MySourceGrid.Rows(MyRow).UserData = _Range
                                        With MySourceGrid
                                            ' Walks every column of the row. Column 0 always gets
                                            ' the label, while other columns are restyled only
                                            ' when they carry user data, so plain cells keep their
                                            ' style.
                                            For nColumn = 0 To .Cols.Count - 1
                                                If nColumn = 0 Then
                                                    If _Range.Name <> "" Then
                                                        ' For example, a range named Sales, fourth in the
                                                        ' list, with formatted bounds 10 and 20, reads
                                                        ' "Sales - 4 - 10 <= X < 20". An unnamed range
                                                        ' starts with "Group" instead.
                                                        .Item(MyRow, nColumn) = _Range.Name & " - " & nCount.ToString & " - " & _Range.FormatedLowValue + " <= X < " & _Range.FormatedHighValue
                                                    Else
                                                        .Item(MyRow, nColumn) = "Group - " & nCount.ToString & " - " & _Range.FormatedLowValue + " <= X < " & _Range.FormatedHighValue
                                                    End If
                                                    ' The label depends only on the range and its
                                                    ' position, so every row a range claims here writes
                                                    ' the same Caption.
                                                    _Range.Caption = CStr(.Item(MyRow, nColumn))
                                                    ' The "Col_" style is an optional companion for
                                                    ' label and member cells. When the grid lacks it,
                                                    ' column 0 keeps its current style but still gets
                                                    ' the text.
                                                    If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                        .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                                    End If
                                                End If
                                                ' Only cells holding user data are recolored. Member
                                                ' cells, both ADOMD.NET and QueryStaticReportMember,
                                                ' take the "Col_" style. Any other data cell except
                                                ' the one being classified takes a copy of the range
                                                ' style that keeps its own number format.
                                                If Not .GetUserData(MyRow, nColumn) Is Nothing Then
                                                    Select Case True
                                                        Case .GetUserData(MyRow, nColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                                                            If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                                .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                                            End If
                                                        Case .GetUserData(MyRow, nColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                                                            If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                                .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                                            End If
                                                        ' The style name joins the range style name, "_R_"
                                                        ' and the cell's old format, for example
                                                        ' "Red_R_#,##0.00". Cells with different formats
                                                        ' therefore get separate shared styles, and
                                                        ' SetOnlyCellStyle1 can set Format on each without
                                                        ' touching the others. Should GetCellStyle give
                                                        ' Nothing here, reading .Format throws and the outer
                                                        ' catch ends the call with the later columns
                                                        ' unstyled.
                                                        Case nColumn <> MyColumn
                                                            oldStyle = MySourceGrid.GetCellStyle(MyRow, nColumn)
                                                            SetOnlyCellStyle1(MySourceGrid, oldStyle, MyRow, nColumn, .Styles(_Range.Style.Name), _Range.Style.Name & "_R_" & oldStyle.Format)
                                                    End Select
                                                End If
                                            Next
                                        End With
                                        ' Stops at the first selected range that styled the cell,
                                        ' so the Max/Min checks below are skipped.
                                        Exit Sub
                                    End If
                                End If

                            Else
                                ' An unselected range still claims the value: it is marked found
                                ' and gets the row's RangeRow, but nothing is painted. The exit
                                ' keeps any later selected range from styling this cell.
                                If nCellValue >= _Range.LowValue AndAlso nCellValue < _Range.HighValue Then
                                    _Range.IsFound = True
                                    If Not MySourceGrid.Rows(MyRow).UserData Is Nothing AndAlso MySourceGrid.Rows(MyRow).UserData.GetType Is GetType(RangeRow) Then
                                        _Range.RangeRows.Add(CType(MySourceGrid.Rows(MyRow).UserData, RangeRow))
                                    End If
                                    Exit Sub
                                End If
                            End If
                        Next
                    ' Here the low bound is open and the high bound closed, so with ranges 0-10
                    ' and 10-20 a value of 10 goes to the first. Apart from the bound tests and
                    ' the label, this branch differs from mode 1 in its column pass: ADOMD.NET
                    ' Member cells are not singled out, and other data cells take the range style
                    ' itself rather than a format-keeping copy.
                    Case 2

                        For Each _Range In Me.Ranges
                            nCount += 1
                            If _Range.IsSelected Then
                                If nCellValue > _Range.LowValue AndAlso nCellValue <= _Range.HighValue Then
                                    ' As in mode 1, a missing grid style lets the loop try the
                                    ' next range.
                                    If Not MySourceGrid.Styles(_Range.Style.Name) Is Nothing Then
                                        MySourceGrid.SetCellStyle(MyRow, MyColumn, MySourceGrid.Styles(_Range.Style.Name))
                                        _Range.IsFound = True
                                        If Not MySourceGrid.Rows(MyRow).UserData Is Nothing AndAlso MySourceGrid.Rows(MyRow).UserData.GetType Is GetType(RangeRow) Then
                                            _Range.RangeRows.Add(CType(MySourceGrid.Rows(MyRow).UserData, RangeRow))
                                        End If
                                        If MySourceGrid.Rows(MyRow).HeightDisplay < MySourceGrid.Styles(_Range.Style.Name).Font.Height Then
                                            MySourceGrid.Rows(MyRow).Height = MySourceGrid.Styles(_Range.Style.Name).Font.Height + 2
                                        End If
                                        MySourceGrid.Cols(0).Visible = True
                                        MySourceGrid.Rows(MyRow).UserData = _Range
                                        With MySourceGrid
                                            For nColumn = 0 To .Cols.Count - 1
                                                If nColumn = 0 Then
                                                    If _Range.Name <> "" Then
                                                        .Item(MyRow, nColumn) = _Range.Name & " - " & nCount.ToString & " - " & _Range.FormatedLowValue + " < X <= " & _Range.FormatedHighValue
                                                    Else
                                                        .Item(MyRow, nColumn) = "Group - " & nCount.ToString & " - " & _Range.FormatedLowValue + " < X <= " & _Range.FormatedHighValue
                                                    End If
                                                    _Range.Caption = CStr(.Item(MyRow, nColumn))
                                                    If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                        .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                                    End If
                                                End If
                                                If Not .GetUserData(MyRow, nColumn) Is Nothing Then
                                                    Select Case True
                                                        Case .GetUserData(MyRow, nColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                                                            If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                                .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                                            End If
                                                        ' Every other data cell except the classified one,
                                                        ' ADOMD.NET Member cells included, gets the range
                                                        ' style as it is. Its own number format is therefore
                                                        ' replaced by the range style's format.
                                                        Case Else
                                                            If nColumn <> MyColumn Then
                                                                .SetCellStyle(MyRow, nColumn, .Styles(_Range.Style.Name))
                                                            End If
                                                    End Select

                                                End If

                                            Next

                                        End With

                                        ' Leaves at the first selected range that styled the cell,
                                        ' skipping the Max/Min checks.
                                        Exit Sub
                                    End If
                                End If
                            Else
                                ' As in mode 1, an unselected range records the match, paints
                                ' nothing, and stops later ranges from claiming the value.
                                If nCellValue > _Range.LowValue AndAlso nCellValue <= _Range.HighValue Then
                                    _Range.IsFound = True
                                    If Not MySourceGrid.Rows(MyRow).UserData Is Nothing AndAlso MySourceGrid.Rows(MyRow).UserData.GetType Is GetType(RangeRow) Then
                                        _Range.RangeRows.Add(CType(MySourceGrid.Rows(MyRow).UserData, RangeRow))
                                    End If
                                    Exit Sub
                                End If
                            End If
                        Next
                End Select

                ' Reached only when no range claimed the value. In mode 1 a value equal to the
                ' high bound of the last range fails "< High". In mode 2 a value equal to the low
                ' bound of the first range fails "> Low". Comparing with the measure's Max and Min
                ' puts those values in the range of the highest upper or the lowest lower bound,
                ' wherever it stands in the list. For example, with ranges 0-10 and 10-20, Max 20
                ' and mode 1, a cell of 20 matches nothing in the loop and lands here in range 2.
                ' If DescriptiveStatistics is Nothing, this access throws into the empty catch.
                Select Case True
                    ' Select Case True takes the first case that is true. When Max equals Min,
                    ' only this branch is tried, and a failed test inside it does not fall through
                    ' to the Min check. OrderByDescending keeps list order among ties, so of the
                    ' ranges sharing the top HighValue, the earliest one is chosen.
                    Case nCellValue = DescriptiveStatistics.Max
                        ' A range added after it, or one narrowed, may stand after the range that
                        ' reaches the maximum; nCount is that range's position, for its label.
                        _Range = Me.Ranges.OrderByDescending(Function(r) r.HighValue).First()
                        nCount = Me.Ranges.IndexOf(_Range) + 1
                        ' Unlike the main loop, an unselected first or last range here records
                        ' nothing and leaves the value unclassified; so does a top range that ends
                        ' below the maximum (deleted or narrowed), short of a rounding of its bound.
                        If _Range.IsSelected AndAlso nCellValue - _Range.HighValue <= System.Math.Abs(nCellValue) * 0.000000001 Then
                            ' The test above allows a billionth of the value. For example, a cell
                            ' of 20 against a top bound of 19.99999999 differs by 1e-8, which is
                            ' under 2e-8, so it passes. A top bound above the maximum always
                            ' passes, since the difference is then negative.
                            If Not MySourceGrid.Styles(_Range.Style.Name) Is Nothing Then
                                MySourceGrid.SetCellStyle(MyRow, MyColumn, MySourceGrid.Styles(_Range.Style.Name))
                                _Range.IsFound = True
                                If Not MySourceGrid.Rows(MyRow).UserData Is Nothing AndAlso MySourceGrid.Rows(MyRow).UserData.GetType Is GetType(RangeRow) Then
                                    _Range.RangeRows.Add(CType(MySourceGrid.Rows(MyRow).UserData, RangeRow))
                                End If
                                If MySourceGrid.Rows(MyRow).HeightDisplay < MySourceGrid.Styles(_Range.Style.Name).Font.Height Then
                                    MySourceGrid.Rows(MyRow).Height = MySourceGrid.Styles(_Range.Style.Name).Font.Height + 2
                                End If
                                ' As in the loop, column 0 is shown to carry the label, and the
                                ' row's UserData now points at the chosen range.
                                MySourceGrid.Cols(0).Visible = True
                                MySourceGrid.Rows(MyRow).UserData = _Range
                                With MySourceGrid
                                    ' This column pass works like mode 2's. Static-report member
                                    ' cells take the "Col_" style, and every other data cell
                                    ' except the classified one takes the range style itself;
                                    ' ADOMD.NET Member cells fall into that second group.
                                    For nColumn = 0 To .Cols.Count - 1
                                        If nColumn = 0 Then
                                            ' The label follows MyCalculation. For any other
                                            ' number no case matches, column 0 keeps its text, and
                                            ' Caption below copies whatever the cell already held.
                                            Select Case MyCalculation
                                                Case 1
                                                    If _Range.Name <> "" Then
                                                        .Item(MyRow, nColumn) = _Range.Name & " - " & nCount.ToString & " - " & _Range.FormatedLowValue + " <= X < " & _Range.FormatedHighValue
                                                    Else
                                                        .Item(MyRow, nColumn) = "Group - " & nCount.ToString & " - " & _Range.FormatedLowValue + " <= X < " & _Range.FormatedHighValue
                                                    End If
                                                Case 2
                                                    If _Range.Name <> "" Then
                                                        .Item(MyRow, nColumn) = _Range.Name & " - " & nCount.ToString & " - " & _Range.FormatedLowValue + " < X <= " & _Range.FormatedHighValue
                                                    Else
                                                        .Item(MyRow, nColumn) = "Group - " & nCount.ToString & " - " & _Range.FormatedLowValue + " < X <= " & _Range.FormatedHighValue
                                                    End If
                                            End Select

                                            _Range.Caption = CStr(.Item(MyRow, nColumn))
                                            If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                            End If

                                        End If
                                        If Not .GetUserData(MyRow, nColumn) Is Nothing Then
                                            Select Case True
                                                Case .GetUserData(MyRow, nColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                                                    If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                        .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                                    End If
                                                Case nColumn <> MyColumn
                                                    .SetCellStyle(MyRow, nColumn, .Styles(_Range.Style.Name))
                                            End Select
                                        End If

                                    Next

                                End With
                                ' The maximum has been placed in the top range; the Min case is
                                ' not reached.
                                Exit Sub
                            End If
                        End If

                    ' Reached only when the value is not the maximum. OrderBy keeps list order
                    ' among ties, so of the ranges sharing the lowest LowValue, the earliest is
                    ' chosen. A value equal to neither statistic, or one failing the test inside,
                    ' leaves the cell and row untouched.
                    Case nCellValue = DescriptiveStatistics.Min
                        _Range = Me.Ranges.OrderBy(Function(r) r.LowValue).First()
                        ' Reset so the label shows that range's position, since the loop has left
                        ' nCount at its end value.
                        nCount = Me.Ranges.IndexOf(_Range) + 1
                        ' The allowance is a billionth of the value's size. At 0 it is 0, so the
                        ' lowest bound must be 0 or below; at 5 it admits a low bound up to
                        ' 5.000000005. A low bound under the minimum always passes.
                        If _Range.IsSelected AndAlso _Range.LowValue - nCellValue <= System.Math.Abs(nCellValue) * 0.000000001 Then
                            If Not MySourceGrid.Styles(_Range.Style.Name) Is Nothing Then
                                MySourceGrid.SetCellStyle(MyRow, MyColumn, MySourceGrid.Styles(_Range.Style.Name))
                                _Range.IsFound = True
                                If Not MySourceGrid.Rows(MyRow).UserData Is Nothing AndAlso MySourceGrid.Rows(MyRow).UserData.GetType Is GetType(RangeRow) Then
                                    _Range.RangeRows.Add(CType(MySourceGrid.Rows(MyRow).UserData, RangeRow))
                                End If
                                If MySourceGrid.Rows(MyRow).HeightDisplay < MySourceGrid.Styles(_Range.Style.Name).Font.Height Then
                                    MySourceGrid.Rows(MyRow).Height = MySourceGrid.Styles(_Range.Style.Name).Font.Height + 2
                                End If
                                ' Same row update as the other paths: the label column is shown
                                ' and UserData is switched to the range.
                                MySourceGrid.Cols(0).Visible = True
                                MySourceGrid.Rows(MyRow).UserData = _Range
                                With MySourceGrid
                                    ' Same column pass as the Max case, with the label chosen by
                                    ' MyCalculation.
                                    For nColumn = 0 To .Cols.Count - 1
                                        If nColumn = 0 Then
                                            Select Case MyCalculation
                                                Case 1
                                                    If _Range.Name <> "" Then
                                                        .Item(MyRow, nColumn) = _Range.Name & " - " & nCount.ToString & " - " & _Range.FormatedLowValue + " <= X < " & _Range.FormatedHighValue
                                                    Else
                                                        .Item(MyRow, nColumn) = "Group - " & nCount.ToString & " - " & _Range.FormatedLowValue + " <= X < " & _Range.FormatedHighValue
                                                    End If
                                                Case 2
                                                    If _Range.Name <> "" Then
                                                        .Item(MyRow, nColumn) = _Range.Name & " - " & nCount.ToString & " - " & _Range.FormatedLowValue + " < X <= " & _Range.FormatedHighValue
                                                    Else
                                                        .Item(MyRow, nColumn) = "Group - " & nCount.ToString & " - " & _Range.FormatedLowValue + " < X <= " & _Range.FormatedHighValue
                                                    End If
                                            End Select
                                            _Range.Caption = CStr(.Item(MyRow, nColumn))
                                            If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                            End If

                                        End If
                                        If Not .GetUserData(MyRow, nColumn) Is Nothing Then
                                            Select Case True
                                                Case .GetUserData(MyRow, nColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                                                    If Not MySourceGrid.Styles("Col_" & _Range.Style.Name) Is Nothing Then
                                                        .SetCellStyle(MyRow, nColumn, .Styles("Col_" & _Range.Style.Name))
                                                    End If
                                                Case nColumn <> MyColumn
                                                    .SetCellStyle(MyRow, nColumn, .Styles(_Range.Style.Name))
                                            End Select

                                        End If

                                    Next

                                End With
                                ' The minimum has been placed in the lowest range; nothing further
                                ' runs.
                                Exit Sub
                            End If
                        End If
                End Select
            Catch ex As Exception

            End Try

        End Sub


        ''' <summary>
        ''' Applies a grid-wide style named StyleStrig to one cell, creating it from cStyle the
        ''' first time that name is seen. Later calls reuse the stored style and ignore cStyle, so
        ''' the first caller's look stays with that name. The row height then grows to 2 pixels over
        ''' the style's font. Any exception is swallowed, leaving the cell unchanged or only partly
        ''' updated.
        ''' </summary>
        Private Sub SetOnlyCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal StyleStrig As String = "My_Style_")
            Try
                If Not ThisGrid.Styles(StyleStrig) Is Nothing Then
                    cStyle = ThisGrid.Styles(StyleStrig)
                Else
                    ' Styles.Add with a base style registers a new named style built from cStyle's
                    ' settings; cStyle itself is not placed in the grid.
                    cStyle = ThisGrid.Styles.Add(StyleStrig, cStyle)
                End If
                ThisGrid.SetCellStyle(Row, Column, cStyle)
                ' This height check uses Rows(Row).Height, not HeightDisplay as SetStyle does.
                If cStyle.Font.Height + 2 > ThisGrid.Rows(Row).Height Then
                    ThisGrid.Rows(Row).Height = cStyle.Font.Height + 2
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Works like SetOnlyCellStyle, but then copies cStyleWithFormat's Format onto the shared
        ''' named style. Because the style is shared, that assignment reaches every cell already
        ''' using the name. SetStyle builds the name from the cell's format, so a name formed that
        ''' way always receives the same format.
        ''' </summary>
        Private Sub SetOnlyCellStyle1(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal cStyleWithFormat As C1.Win.C1FlexGrid.CellStyle, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal StyleStrig As String = "My_Style_")
            Try
                If Not ThisGrid.Styles(StyleStrig) Is Nothing Then
                    cStyle = ThisGrid.Styles(StyleStrig)
                Else
                    cStyle = ThisGrid.Styles.Add(StyleStrig, cStyle)
                End If
                ' The format is set after the lookup so that a style found by name, and not just a
                ' newly added one, shows the caller's number format.
                cStyle.Format = cStyleWithFormat.Format
                ThisGrid.SetCellStyle(Row, Column, cStyle)
                ' As in SetOnlyCellStyle, the row is made 2 pixels taller than the font when it is
                ' shorter; errors end the call silently.
                If cStyle.Font.Height + 2 > ThisGrid.Rows(Row).Height Then
                    ThisGrid.Rows(Row).Height = cStyle.Font.Height + 2
                End If
            Catch ex As Exception
            End Try
        End Sub

    End Class
End Namespace
