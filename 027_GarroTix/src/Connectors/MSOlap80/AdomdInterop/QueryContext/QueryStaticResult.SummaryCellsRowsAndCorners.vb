' Fills the summary cells of a C1FlexGrid pivot report: the right-hand total columns, the bottom
' total rows, and the corner cells where they meet. It handles both layouts, with measures along
' the columns or along the rows. Grid regions come from the shared counters: fixed rows and
' columns first, then mvarRowCount data rows and mvarColumnCount data columns, then
' mvarSumRowCount bottom rows and mvarSumColumnCount right columns. Data cells carry
' QueryStaticReportCell objects in their user data, which GetFastQueryMeasure maps to a
' QueryMeasure. RightCornerStyle and MeasuresInROWBottom recover a measure from header text and
' choose a named style per measure. CleanupALL releases the cached cells, measures and panel
' references.
Imports Microsoft.AnalysisServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports MSOlap = Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSAS2k.InfPower.ADO
Imports GarroTix.Utility
Imports GarroTix.Connectors.TableResultHandling
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

Imports C1.Win.C1Chart
Imports GarroTix.MiniGraph
Imports GarroTix.Orion.Core
Imports GarroTix.Orion
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.RefreshOption
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Class QueryStaticResult
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult


    ''' <summary>
    ''' Totals each right-hand summary column over the visible data rows and writes the result into
    ''' the first bottom summary row (mvarRowCount + mvarFixedRowCount). It reads values already
    ''' present in those columns. SUM divides by 1 and AVG by the visible-row count, so visible
    ''' values 2, 4 and 6 give 12 or 4. PSET ignores the data and writes a fixed percentage through
    ''' RightCornerStyle.
    ''' </summary>
    Private Sub MeasuresInCOLSdataRightCorner(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                          ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, ByVal StringFormat As String, _
                                          Optional ByVal TipOperacije As String = "SUM")

        Dim RowCount As Integer = 0

        Dim found As Boolean = False

        Try

            ' popunjavanje buduceg desnog ulga tabele statistickim podacima
            Dim RowNum As Integer
            Dim _FixedRowCount As Integer
            _FixedRowCount = mvarFixedRowCount

            ' Starts after the fixed and data columns, so only the summary columns on the right
            ' are visited.
            For ColNum As Integer = mvarColumnCount + mvarFixedColumnCount To ThisGrid.Cols.Count - 1
                Dim mysum As Double = 0
                RowCount = 0
                found = False
                Try

                    ' Stops before the last mvarSumRowCount rows so the summary rows are not added
                    ' into their own totals.
                    For RowNum = _FixedRowCount To ThisGrid.Rows.Count - mvarSumRowCount - 1
                        ' Hidden rows, such as collapsed members, are left out of both the sum and
                        ' the average divisor.
                        If ThisGrid.Rows(RowNum).Visible = False Then Continue For
                        RowCount += 1
                        Dim value As Object
                        value = ThisGrid(RowNum, ColNum)
                        ' An empty cell is treated as zero and is still counted in RowCount, so it
                        ' lowers an average.
                        If value Is Nothing Then value = 0
                        If CommonRoutines.IsNumericVariant(value) Then
                            found = True
                            mysum += CType(value, Double)
                        End If
                    Next
                Catch ex As System.Exception
                    ' A failure here only interrupts the current column's scan, and whatever was
                    ' summed so far is still written below.
                    MessageBox.Show("Measure COLs data right corner Statitc Inner", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try


                If TipOperacije = "SUM" Then
                    RightCornerStyle(ThisGrid, mvarRowCount + mvarFixedRowCount, ColNum, MyStyle, found, mysum, 1, StringFormat)
                ElseIf TipOperacije = "AVG" Then
                    RightCornerStyle(ThisGrid, mvarRowCount + mvarFixedRowCount, ColNum, MyStyle, found, mysum, RowCount, StringFormat)

                ElseIf TipOperacije = "PSET" Then

                    ' PSET passes a sum and count of 1 and sends "PSET" in place of the style
                    ' name. This makes RightCornerStyle write 1, shown as 100.00%.
                    RightCornerStyle(ThisGrid, mvarRowCount + mvarFixedRowCount, ColNum, MyStyle, found, 1, 1, TipOperacije)
                End If
            Next
        Catch ex As System.Exception
            MessageBox.Show("Measure In COLs data right corner Static", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally

        End Try
    End Sub



    ''' <summary>
    ''' For measures laid out on rows, totals each data row into the first column after the data
    ''' columns. It runs one pass per query measure. In each row, only cells whose measure matches
    ''' the current one add to the total, so rows belonging to other measures end up with found =
    ''' False. Only SUM and AVG produce output.
    ''' </summary>
    Private Sub MeasuresInROWSdataRight(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                        ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, _
                                        ByVal StringFormat As String, _
                                        Optional ByVal TipOperacije As String = "SUM")

        Dim RowCount As Integer = 0

        Dim found As Boolean = False

        Dim FixedRowCount As Integer

        Try

            For IndexMeasure As Integer = 0 To QueryMeasures.Count - 1

                FixedRowCount = mvarFixedRowCount


                Dim ThisQM As QueryMeasure = Nothing

                found = QueryMeasures.Item(IndexMeasure).IsNumeric

                ' The found value set just above is replaced per row, so only matches within the
                ' row decide whether a total is written.
                For Rownum As Integer = FixedRowCount To ThisGrid.Rows.Count - mvarSumRowCount - 1

                    Dim mysum As Double = 0
                    RowCount = 0
                    found = False
                    Dim StaticReportCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell

                    ' Sum columns on the right are excluded so an earlier total is never counted
                    ' again.
                    For ColNum As Integer = mvarFixedColumnCount To ThisGrid.Cols.Count - 1 - mvarSumColumnCount
                        StaticReportCell = Nothing
                        ThisQM = Nothing

                        ' Only cells carrying a QueryStaticReportCell take part. Header or blank
                        ' cells leave ThisQM as Nothing and are skipped.
                        If ThisGrid.GetUserData(Rownum, ColNum) IsNot Nothing AndAlso ThisGrid.GetUserData(Rownum, ColNum).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then
                            StaticReportCell = CType(ThisGrid.GetUserData(Rownum, ColNum), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                        End If

                        If StaticReportCell IsNot Nothing Then
                            ThisQM = GetFastQueryMeasure(ThisGrid, Rownum, ColNum)
                        End If

                        If ThisQM IsNot Nothing Then
                            If (ThisQM.MeasureName.Equals(QueryMeasures.Item(IndexMeasure).MeasureName)) Then
                                found = True

                                RowCount += 1


                                ' Null cells, non-numeric measures and measures whose
                                ' MeasureTotalSum is zero still count toward RowCount but add
                                ' nothing to the sum.
                                If (ThisQM.IsNumeric AndAlso StaticReportCell.CellIsNull = False AndAlso Not QueryMeasures.Item(IndexMeasure).MeasureTotalSum = 0) Then
                                    Dim value As Double = CDbl(StaticReportCell.CellValue)
                                    mysum = mysum + CDbl(value)
                                End If
                            Else
                                ' Reaching a cell of another measure ends the row scan. The row is
                                ' then treated as not belonging to the current measure.
                                Exit For
                            End If
                        End If

                    Next
                    ' The measure passed along is the one from the last cell examined, not
                    ' necessarily the measure being totalled.
                    If TipOperacije = "SUM" Then
                        MeasuresInROWRightColumn(ThisGrid, ThisQM, QueryMeasures.Item(IndexMeasure), Rownum, mvarColumnCount + mvarFixedColumnCount, found, mysum, 1, MyStyle, StringFormat)
                    ElseIf TipOperacije = "AVG" Then
                        MeasuresInROWRightColumn(ThisGrid, ThisQM, QueryMeasures.Item(IndexMeasure), Rownum, mvarColumnCount + mvarFixedColumnCount, found, mysum, RowCount, MyStyle, StringFormat)
                    End If


                Next
            Next
        Catch ex As System.Exception
            ErrorMessage("Measures In ROWs data right Static", ex.Message, " ")
        Finally

        End Try
    End Sub



    ''' <summary>
    ''' For measures on rows, totals each data column per measure into a bottom row. The bottom row
    ''' is offset by the measure's index: the first measure goes to row mvarRowCount +
    ''' mvarFixedRowCount, the second to the next row, and so on. While scanning, it also rewrites
    ''' every matching data cell: numeric values as Double (0 when null or the measure's total is
    ''' zero), other values through MyCellIfNotValue. It then applies the measure's "My_Style_"
    ''' style to each rewritten cell.
    ''' </summary>
    Private Sub MeasuresInROWSdataBottom(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                         ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, _
                                         ByVal StringFormat As String, _
                                         Optional ByVal TipOperacije As String = "SUM")

        Dim RowCount As Integer = 0

        Dim found As Boolean = False
        Dim FixedRowCount As Integer
        Dim MeasureIndex As Integer
        Try

            For IndexMeasure As Integer = 0 To QueryMeasures.Count - 1

                MeasureIndex = IndexMeasure

                FixedRowCount = mvarFixedRowCount
                found = QueryMeasures.Item(IndexMeasure).IsNumeric

                ' Each data column gets its own total, so found, sum and count are reset per
                ' column.
                For ColNum As Integer = mvarFixedColumnCount To ThisGrid.Cols.Count - 1 - mvarSumColumnCount

                    Dim mysum As Double = 0
                    found = False
                    RowCount = 0

                    For Rownum As Integer = FixedRowCount To ThisGrid.Rows.Count - mvarSumRowCount - 1
                        Dim StaticReportCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = Nothing
                        Dim ThisQM As QueryMeasure = Nothing

                        If ThisGrid.GetUserData(Rownum, ColNum) IsNot Nothing AndAlso ThisGrid.GetUserData(Rownum, ColNum).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then
                            StaticReportCell = CType(ThisGrid.GetUserData(Rownum, ColNum), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                        End If


                        If StaticReportCell IsNot Nothing Then
                            ThisQM = GetFastQueryMeasure(ThisGrid, Rownum, ColNum)

                        End If

                        ' Cells without a matching report cell or measure are left untouched and
                        ' do not count.
                        If Not ThisQM Is Nothing AndAlso ThisQM.MeasureName.Equals(QueryMeasures.Item(IndexMeasure).MeasureName) Then

                            found = True
                            RowCount += 1


                            If ThisQM.IsNumeric Then

                                If StaticReportCell.CellIsNull = False AndAlso Not QueryMeasures.Item(IndexMeasure).MeasureTotalSum = 0 Then


                                    Dim value As Double = CDbl(StaticReportCell.CellValue)

                                    mysum = mysum + CDbl(value)

                                    ' Storing the value as a Double lets the corner routines read
                                    ' it back as numeric from the grid.
                                    ThisGrid(Rownum, ColNum) = CDbl(value)

                                Else

                                    ThisGrid(Rownum, ColNum) = 0

                                End If

                            Else
                                ' Non-numeric measures are written without being summed, though
                                ' they still count toward an AVG divisor.
                                MyCellIfNotValue(ThisGrid, Rownum, ColNum, StaticReportCell, QueryMeasures.Item(IndexMeasure))
                            End If

                            GetAndSetCellStyle(ThisGrid, QueryMeasures.Item(IndexMeasure), Rownum, ColNum, "My_Style_")

                        End If


                    Next
                    If TipOperacije = "SUM" Then
                        ' The SUM and AVG branches pass the same index, because MeasureIndex was
                        ' copied from IndexMeasure.
                        MeasuresInROWBottom(ThisGrid, Nothing, QueryMeasures.Item(IndexMeasure), MeasureIndex, mvarRowCount + mvarFixedRowCount + IndexMeasure, ColNum, found, mysum, 1, MyStyle, StringFormat)
                    ElseIf TipOperacije = "AVG" Then
                        MeasuresInROWBottom(ThisGrid, Nothing, QueryMeasures.Item(IndexMeasure), IndexMeasure, mvarRowCount + mvarFixedRowCount + IndexMeasure, ColNum, found, mysum, RowCount, MyStyle, StringFormat)
                    End If

                Next
            Next
        Catch ex As System.Exception
            ErrorMessage("Measures In ROWs data bottom Static", ex.Message, " ")
        Finally

        End Try

    End Sub
    ''' <summary>
    ''' Returns the grid style named StyleStrig plus the measure name, creating it from
    ''' ThisBaseStyle on first use. Measures therefore share one style per name. Its Format is reset
    ''' to the measure's FormatStringToUse on every call. If the lookup throws before assignment,
    ''' Nothing is returned.
    ''' </summary>
    Private Function ReturnCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                     ByVal ThisQM As QueryMeasure, _
                                     ByVal Row As Integer, _
                                     ByVal Column As Integer, _
                                     ByVal ThisBaseStyle As C1.Win.C1FlexGrid.CellStyle, _
                                     Optional ByVal StyleStrig As String = "My_Style_") As C1.Win.C1FlexGrid.CellStyle

        Dim BurStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

        Try

            If Not ThisGrid.Styles(StyleStrig & ThisQM.MeasureName) Is Nothing Then
                BurStyle = ThisGrid.Styles(StyleStrig & ThisQM.MeasureName)
            Else
                BurStyle = ThisGrid.Styles.Add(StyleStrig & ThisQM.MeasureName, ThisBaseStyle)
            End If

            ' The format is applied even when the style already existed, so a later format change
            ' for the measure reaches every cell that uses the style.
            BurStyle.Format = ThisQM.FormatStringToUse

        Catch ex As System.Exception
            ErrorMessage("Return Cell Style", ex.Message, " ")
        Finally

        End Try

        Return BurStyle
    End Function


    ''' <summary>
    ''' Writes a corner or summary value and styles it according to the measure whose column header
    ''' sits in the last fixed row. A value is written only for a numeric measure and only when
    ''' Myfound is set. Double division by a zero mycount gives NaN or infinity rather than raising
    ''' an error. StringFormat is used as a style-name prefix unless it is "PSET".
    ''' </summary>
    Private Sub RightCornerStyle(ByRef MyGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                       ByVal Row As Integer, ByVal Column As Integer, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, _
                       ByVal Myfound As Boolean, ByVal mysum As Double, ByVal mycount As Double, Optional ByVal StringFormat As String = "My_Right_Corner_Style")

        ' The header text must have at least three characters. Shorter text throws here, before
        ' the Try, and the exception reaches the caller's handler.
        Dim mystr As String = CType(MyGrid(mvarFixedRowCount - 1, Column), Object).ToString()
        ' Drops the last three characters of the header before the lookup. For example, a header
        ' of "Revenue" plus three trailing characters becomes "Revenue".
        mystr = mystr.Substring(0, mystr.ToString().Length - 3)
        Dim RightCornerStyle As C1.Win.C1FlexGrid.CellStyle = MyStyle

        Try
            ' The lookup tries the unique name first, for example [Measures].[Revenue], and falls
            ' back to matching the caption.
            Dim QM As QueryMeasure = Me.QueryMeasures(String.Format("[Measures].[{0}]", mystr))


            If QM Is Nothing Then

                For Each Measure_ As QueryMeasure In Me.QueryMeasures

                    If mystr = Measure_.MeasureCaption Then
                        QM = Measure_
                        Exit For
                    End If
                Next

            End If

            If Not QM Is Nothing Then

                If Myfound Then

                    If QM.IsNumeric Then
                        ' Averages are produced here. For example, a sum of 12 with mycount 3
                        ' writes 4, while SUM passes 1 and writes 12.
                        mysum = mysum / mycount
                        MyGrid(Row, Column) = mysum
                    End If


                    ' In PSET mode the passed style object itself gets the percent format, so
                    ' every cell already using that style changes with it.
                    If StringFormat = "PSET" Then
                        RightCornerStyle = MyStyle
                        RightCornerStyle.Format = "0.00%"
                    Else
                        RightCornerStyle = ReturnCellStyle(MyGrid, QM, Row, Column, MyStyle, StringFormat)
                    End If

                    MyGrid.SetCellStyle(Row, Column, RightCornerStyle)

                End If

            Else

                ' When no measure matches the header, the cell keeps its value and only gets the
                ' base style.
                MyGrid.SetCellStyle(Row, Column, MyStyle)

            End If

            ' Increases the row height when the chosen font needs it, and never shrinks the row.
            If RightCornerStyle.Font.Height + RowHeightConstant > MyGrid.Rows(Row).Height Then MyGrid.Rows(Row).Height = RightCornerStyle.Font.Height + RowHeightConstant

        Catch ex As System.Exception
            ErrorMessage("RightCorner Style", ex.Message, " ")
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Totals each bottom summary row across the data columns into the first right-hand sum column,
    ''' filling the bottom-right corner. It reads values that MeasuresInROWSdataBottom writes into
    ''' those rows, so it sees them only if that ran first. SUM and AVG are matched
    ''' case-insensitively, but PSET must be upper case. Errors are silently ignored.
    ''' </summary>
    Private Sub MeasuresInROWSdataRightCorner(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                         ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, _
                                         ByVal StringFormat As String, _
                                         Optional ByVal TipOperacije As String = "SUM")

        Dim RowCount As Integer = 0

        Dim found As Boolean = False

        Try

            Dim FixedRowCount As Integer
            ' Starts at the first row after the data rows, so only the bottom summary rows are
            ' processed.
            FixedRowCount = mvarFixedRowCount + mvarRowCount




            For rownum As Integer = FixedRowCount To ThisGrid.Rows.Count - 1
                Dim mysum As Double = 0
                RowCount = 0
                found = False
                ' Every data column counts toward the AVG divisor, with no visibility check. For
                ' example, values 4 and 6 across two columns give 10 for SUM and 5 for AVG.
                For ColNum As Integer = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1

                    RowCount += 1
                    Dim value As Object
                    value = ThisGrid(rownum, ColNum)
                    If value Is Nothing Then value = 0
                    If CommonRoutines.IsNumericVariant(value) Then
                        found = True
                        mysum += CType(value, Double)
                    End If
                Next

                ' Both SUM and AVG pass "SUM" as the final argument, and only the divisor differs
                ' between them.
                If TipOperacije.ToUpper = "SUM" Then
                    MeasuresInROWCorner(ThisGrid, Nothing, rownum, ThisGrid.Cols.Count - mvarSumColumnCount, found, mysum, 1, MyStyle, StringFormat, "SUM")
                ElseIf TipOperacije.ToUpper = "AVG" Then
                    MeasuresInROWCorner(ThisGrid, Nothing, rownum, ThisGrid.Cols.Count - mvarSumColumnCount, found, mysum, RowCount, MyStyle, StringFormat, "SUM")

                ElseIf TipOperacije = "PSET" Then
                    MeasuresInROWCorner(ThisGrid, Nothing, rownum, ThisGrid.Cols.Count - mvarSumColumnCount, found, 1, 1, MyStyle, StringFormat, TipOperacije)
                End If
            Next
        Catch ex As System.Exception
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Releases the result's cached data. Each report cell's members are cleared first, then the
    ''' array is dropped, and the same is done for measure display and style references. If any
    ''' element throws, for example a Nothing cell, the rest of the array is skipped silently, but
    ''' the later releases still run.
    ''' </summary>
    Public Sub CleanupALL() Implements ITableResult.CleanupALL
        Try
            If Not mvarDataArray Is Nothing Then
                ' GetLowerBound and GetUpperBound are used so the array works whatever its base
                ' index.
                For idx As Integer = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                    For jdx As Integer = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                        Dim NodeValue As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = CType(mvarDataArray.GetValue(idx, jdx), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                        NodeValue.ClearCellmembers()
                        NodeValue = Nothing
                    Next
                Next
            End If
        Catch exx As System.Exception
        End Try

        ' The array is released only after its cells are cleared, because the loop above needs it.
        mvarDataArray = Nothing

        If Not mvarQueryMeasures Is Nothing Then

            If mvarQueryMeasures.Count > 0 Then
                For Each vv As QueryMeasure In mvarQueryMeasures
                    ' Display and Style references are dropped before the collection is cleared,
                    ' so measures kept elsewhere no longer hold them.
                    If Not vv.Display Is Nothing Then vv.Display = Nothing
                    If Not vv.Style Is Nothing Then vv.Style = Nothing
                Next vv

                mvarQueryMeasures.Clear()
            End If

            mvarQueryMeasures = Nothing
        End If

        If Not mvarColumnHeirarchies Is Nothing Then mvarColumnHeirarchies.Clear()
        If Not mvarRowHeirarchies Is Nothing Then mvarRowHeirarchies.Clear()
        If Not mvarQueryGraph2DAllMembers Is Nothing Then mvarQueryGraph2DAllMembers.Clear()
        If Not Me.QueryGraph2DAllMembers Is Nothing Then Me.QueryGraph2DAllMembers.Clear()

        ' The panel's document and the panel field are released only when the panel property is
        ' non-Nothing.
        If Not Me.QueryStaticReportPanel Is Nothing Then
            If Not Me.QueryStaticReportPanel.QueryDocument Is Nothing Then
                Me.QueryStaticReportPanel.QueryDocument = Nothing
            End If


            If Not mvarQueryStaticReportPanel Is Nothing Then
                mvarQueryStaticReportPanel = Nothing
            End If
        End If

    End Sub


    ''' <summary>
    ''' Writes the average or total for one measure into its bottom row, mvarRowCount +
    ''' mvarFixedRowCount + Index, and styles the cell. The style is applied only when the row
    ''' header names the same measure as QueryMeasures(Index). Nothing happens when myFound is
    ''' False.
    ''' </summary>
    Private Sub MeasuresInROWBottom(ByRef Thisgrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                    ByVal ThisQM As QueryMeasure, ByVal ThisQM_1 As QueryMeasure, ByVal Index As Integer, _
                                    ByVal Row As Integer, ByVal Column As Integer, ByVal myFound As Boolean, _
                                    ByVal mysum As Double, ByVal mycount As Double, ByVal MYStyle As C1.Win.C1FlexGrid.CellStyle, _
                                    Optional ByVal Stringformat As String = "My_Bottom_Style_")

        Dim burCellStyle As C1.Win.C1FlexGrid.CellStyle

        If myFound Then

            burCellStyle = MYStyle


            If ThisQM_1.IsNumeric Then
                ' A zero count is guarded here, so an empty AVG leaves the cell as it was instead
                ' of writing a division result.
                If Not mycount = 0 Then Thisgrid(mvarRowCount + mvarFixedRowCount + Index, Column) = mysum / mycount
            End If

            ' The row header is read from the last fixed column. As in RightCornerStyle, three
            ' trailing characters are stripped, and text shorter than that throws into the
            ' caller's handler.
            Dim mystr As String = CType(Thisgrid(mvarRowCount + mvarFixedRowCount + Index, mvarFixedColumnCount - 1), Object).ToString()
            mystr = mystr.Substring(0, mystr.ToString().Length - 3)
            Dim QM As QueryMeasure = Me.QueryMeasures(String.Format("[Measures].[{0}]", mystr))


            If QM Is Nothing Then

                For Each Measure_ As QueryMeasure In Me.QueryMeasures

                    If mystr = Measure_.MeasureCaption Then
                        QM = Measure_
                        Exit For
                    End If
                Next
            End If

            ' Comparing against QueryMeasures(Index) keeps a header for one measure from styling
            ' another measure's row.
            If Not QM Is Nothing AndAlso QM.MeasureName.Equals(QueryMeasures(Index).MeasureName) Then

                If QM.IsNumeric Then

                    ' A measure with its own format string gets a style named after it. Without
                    ' one, it gets a separate "nn"-prefixed style with the "n" number format, so
                    ' the two kinds never share a style.
                    If Not QueryMeasures(Index).FormatStringToUse = "" Then

                        If Not Thisgrid.Styles(Stringformat & QueryMeasures(Index).MeasureName) Is Nothing Then
                            burCellStyle = Thisgrid.Styles(Stringformat & QueryMeasures(Index).MeasureName)
                        Else
                            burCellStyle = Thisgrid.Styles.Add(Stringformat & QueryMeasures(Index).MeasureName, MYStyle)
                        End If

                        burCellStyle.Format = QueryMeasures(Index).FormatStringToUse
                    Else

                        If Not Thisgrid.Styles(Stringformat & "nn" & QueryMeasures(Index).MeasureName) Is Nothing Then
                            burCellStyle = Thisgrid.Styles(Stringformat & "nn" & QueryMeasures(Index).MeasureName)
                        Else
                            burCellStyle = Thisgrid.Styles.Add(Stringformat & "nn" & QueryMeasures(Index).MeasureName, MYStyle)
                        End If

                        If QueryMeasures(Index).IsNumeric Then burCellStyle.Format = "n"

                    End If

                End If

                ' A non-numeric matching measure still gets the base style passed in.
                Thisgrid.SetCellStyle(Row, Column, burCellStyle)

            End If

            ' Grows the row to fit the chosen style's font plus RowHeightConstant, and never
            ' shrinks it.
            If burCellStyle.Font.Height + RowHeightConstant > Thisgrid.Rows(Row).Height Then Thisgrid.Rows(Row).Height = burCellStyle.Font.Height + RowHeightConstant

        End If

    End Sub
End Class
End Namespace
