' Colours the data cells of one chosen measure in a C1FlexGrid by value band, and rewrites
' placeholder text in the grid's row and column headers. Each public method has two paths: when
' mvarDataArray is present it reads QueryTableCell and QueryTableParserMember objects, otherwise a
' fast variant reads ADOMD Cell and Member objects stored as grid user data. Both paths use the
' same indices for array and grid, with data starting after mvarFixedRowCount fixed rows and
' mvarFixedColumnCount fixed columns. Every method exits early when mvarColumnAxis is Nothing.
' Band styles are named from the measure name and band index, and each range pass removes them
' before use so they are recreated with the current colours. All cells that fall into the same
' band then share one style.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region "compatibility constants"
        ''' <summary>
        ''' Styles each numeric cell of the measure named by RangeMeasure with the style of the
        ''' first band whose bounds contain its value, reading cells from mvarDataArray.
        ''' MyIncludeData is only passed on to the fast variant.
        ''' </summary>
        Public Sub DisplayRanges(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
            Try
                'Finds the measure requested in the measure collection
                If mvarColumnAxis Is Nothing Then Exit Sub
                ' Without a parsed cell array the cells can only be found through grid user data,
                ' so the work goes to DisplayFastRanges, which repeats the measure lookup itself.
                If mvarDataArray Is Nothing Then
                    DisplayFastRanges(MyGridControl, MyIncludeData)
                    Exit Sub
                End If
                Dim mystyle As C1.Win.C1FlexGrid.CellStyle
                Dim newstyle As C1.Win.C1FlexGrid.CellStyle
                Dim MySelectedMeasure As String = ""
                Dim MyCurrentQueryMeasure As QueryMeasure = Nothing
                Dim flagrange As Boolean = True
                ' Only the first measure whose name equals RangeMeasure is used. When none
                ' matches, flagrange stays True and the pass ends before any style is touched.
                For Each MyQueryMeasure As QueryMeasure In Me.QueryMeasures
                    If MyQueryMeasure.MeasureName = RangeMeasure Then
                        MyCurrentQueryMeasure = MyQueryMeasure
                        flagrange = False
                        Exit For
                    End If

                Next
                If flagrange = True Then Exit Sub
                ' Style names follow "<measure>_RANGE_<index>_R_", for example "Sales_RANGE_2_R_"
                ' for band 2 of measure "Sales". Removing them first makes the lookups below
                ' create fresh styles with the current RangeForeColor and RangeBackColor.
                ' Otherwise a style left from an earlier pass would be found by name and its old
                ' colours reused.
                For x As Integer = 0 To RangeNumber - 1
                    If Not MyGridControl.Styles.Item(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + x.ToString + "_R_") Is Nothing Then
                        MyGridControl.Styles.Remove(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + x.ToString + "_R_")
                    End If
                Next

                With MyGridControl

                    ' Painting is suspended while many cell styles change; it is turned back on
                    ' after autosizing or in the Catch.
                    .Redraw = False

                    Dim MyGridRowIdx As Integer
                    Dim MyGridColIdx As Integer
                    Dim MyArrayRowIdx As Integer
                    Dim MyArrayColIdx As Integer
                    Dim x As Integer

                    ' RangeDirection decides which bound of a band is inclusive: False gives bands
                    ' [min, max), True gives (min, max]. Apart from the comparison the two
                    ' branches are identical.
                    If Not RangeDirection Then
                        For x = 0 To Me.QueryMeasures.Count - 1

                            ' Array and grid share coordinates, so MyArrayRowIdx and MyArrayColIdx
                            ' both read mvarDataArray and address the grid cell. MyGridRowIdx and
                            ' MyGridColIdx only count across the mvarRowCount by mvarColumnCount
                            ' data block.
                            MyArrayRowIdx = mvarFixedRowCount
                            For MyGridRowIdx = 0 To mvarRowCount - 1
                                MyArrayColIdx = mvarFixedColumnCount
                                For MyGridColIdx = 0 To mvarColumnCount - 1

                                    ' Empty array slots are Nothing and are skipped. Only cells
                                    ' whose CellMeasure equals the chosen measure and that are
                                    ' numeric get styled; text cells keep their style.
                                    Dim TmpCell As QueryTableCell = mvarDataArray.GetValue(MyArrayRowIdx, MyArrayColIdx)
                                    If Not TmpCell Is Nothing Then
                                        If TmpCell.CellMeasure.Equals(MyCurrentQueryMeasure.MeasureName) Then
                                            If TmpCell.IsNumericCell Then
                                                ' Bands are tested in list order and the first match
                                                ' wins; a value outside every band keeps its current
                                                ' style. Example with minimums {0, 10} and maximums
                                                ' {10, 20}: value 10 fails band 0 because 10 < 10 is
                                                ' false, and matches band 1.
                                                For i As Integer = 0 To RangeMinimum.Count - 1
                                                    ' A ValueOriginal that CDbl cannot convert throws
                                                    ' here and ends the whole pass through the outer
                                                    ' Catch. Cells styled before it keep their band
                                                    ' styles.
                                                    If CDbl(TmpCell.ValueOriginal) >= RangeMinimum.Item(i) AndAlso CDbl(TmpCell.ValueOriginal) < RangeMaximum.Item(i) Then
                                                        ' The cell's own style, or the grid's Normal style
                                                        ' when it has none, is the base copied into a new
                                                        ' band style and the source of the number format.
                                                        mystyle = If(.GetCellStyle(MyArrayRowIdx, MyArrayColIdx), .Styles.Normal)
                                                        If Not MyGridControl.Styles.Item(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + i.ToString + "_R_") Is Nothing Then
                                                            newstyle = MyGridControl.Styles.Item(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + i.ToString + "_R_")
                                                        Else
                                                            ' The new style starts from the cell's current style
                                                            ' with the range colours added. Add returns the
                                                            ' instance the grid keeps, which later cells in the
                                                            ' same range share.
                                                            newstyle = MyGridControl.Styles.Add(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + i.ToString + "_R_", mystyle)
                                                            newstyle.ForeColor = RangeForeColor.Item(i)
                                                            newstyle.BackColor = RangeBackColor.Item(i)
                                                        End If

                                                        ' The band style takes the format of the cell being
                                                        ' styled, so the colours change but the number
                                                        ' display does not.
                                                        newstyle.Format = mystyle.Format
                                                        .SetCellStyle(MyArrayRowIdx, MyArrayColIdx, newstyle)
                                                        ' Leaving at the first match means that when bands
                                                        ' overlap, a cell is only ever styled by the earlier
                                                        ' band.
                                                        Exit For
                                                    End If
                                                Next 'Try to find a valid range interval
                                            Else
                                            End If  'Can apply ranges to texts
                                        End If  'Not the same measure
                                    End If  'Not a valid cell
                                    ' The column index advances for every slot, skipped ones
                                    ' included, which keeps array and grid positions aligned.
                                    MyArrayColIdx += 1

                                Next 'X Columns
                                ' The column index is reset to the first data column at the start
                                ' of each row, so only the row index carries over.
                                MyArrayRowIdx += 1

                            Next 'X Rows
                        Next 'Next measure based on R direction
                    Else
                        ' Mirror of the branch above, except that band i matches when min < value
                        ' <= max. With the same bands, value 10 now matches band 0 (10 > 0 and 10
                        ' <= 10), and value 0 matches no band.
                        For x = 0 To Me.QueryMeasures.Count - 1

                            MyArrayRowIdx = mvarFixedRowCount
                            For MyGridRowIdx = 0 To mvarRowCount - 1
                                MyArrayColIdx = mvarFixedColumnCount
                                For MyGridColIdx = 0 To mvarColumnCount - 1

                                    Dim TmpCell As QueryTableCell = mvarDataArray.GetValue(MyArrayRowIdx, MyArrayColIdx)
                                    If Not TmpCell Is Nothing Then
                                        If TmpCell.CellMeasure.Equals(MyCurrentQueryMeasure.MeasureName) Then
                                            If TmpCell.IsNumericCell Then
                                                For i As Integer = 0 To RangeMinimum.Count - 1
                                                    If CDbl(TmpCell.ValueOriginal) > RangeMinimum.Item(i) AndAlso CDbl(TmpCell.ValueOriginal) <= RangeMaximum.Item(i) Then
                                                        mystyle = If(.GetCellStyle(MyArrayRowIdx, MyArrayColIdx), .Styles.Normal)
                                                        If Not MyGridControl.Styles.Item(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + i.ToString + "_R_") Is Nothing Then
                                                            newstyle = MyGridControl.Styles.Item(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + i.ToString + "_R_")
                                                        Else
                                                            newstyle = MyGridControl.Styles.Add(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + i.ToString + "_R_", mystyle)
                                                            newstyle.ForeColor = RangeForeColor.Item(i)
                                                            newstyle.BackColor = RangeBackColor.Item(i)
                                                        End If

                                                        newstyle.Format = mystyle.Format
                                                        .SetCellStyle(MyArrayRowIdx, MyArrayColIdx, newstyle)
                                                        Exit For
                                                    End If

                                                Next 'Try to find a valid range interval
                                            Else
                                            End If  'Can apply ranges to texts
                                        End If  'Not the same measure
                                    End If  'Not a valid cell
                                    MyArrayColIdx += 1

                                Next 'X Columns
                                MyArrayRowIdx += 1

                            Next 'X Rows
                        Next 'Next measure based on R direction
                    End If

                    ' Every column, fixed ones included, is autosized so widths fit the formats
                    ' just applied. DisplayFastRanges does not do this step.
                    For x = 0 To .Cols.Count - 1
                        .AutoSizeCol(x)
                    Next

                    .Redraw = True

                End With
            Catch ex As Exception
                ' Any exception, such as a value CDbl cannot convert, ends the pass with the
                ' styles applied so far. Painting is turned back on here.
                MyGridControl.Redraw = True
            End Try
        End Sub
        ''' <summary>
        ''' Applies the same banding as DisplayRanges to grids whose cells hold ADOMD Cell objects
        ''' as user data, finding each cell's measure through GetFastQueryMeasure. In the
        ''' RangeDirection False branch the style steps sit in local Try blocks, so a failure there
        ''' skips only that cell. Columns are not autosized here.
        ''' </summary>
        Private Sub DisplayFastRanges(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
            Try
                Dim MySelectedMeasure As String = ""
                Dim MyCurrentQueryMeasure As QueryMeasure = Nothing
                Dim flagrange As Boolean = True
                For Each MyQueryMeasure As QueryMeasure In Me.QueryMeasures
                    If MyQueryMeasure.MeasureName = RangeMeasure Then
                        MyCurrentQueryMeasure = MyQueryMeasure
                        flagrange = False
                        Exit For
                    End If

                Next
                If flagrange = True Then Exit Sub

                ' Styles are removed before the column-axis check, so a call without a column axis
                ' still clears old band styles.
                For x As Integer = 0 To RangeNumber - 1
                    If Not MyGridControl.Styles.Item(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + x.ToString + "_R_") Is Nothing Then
                        MyGridControl.Styles.Remove(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + x.ToString + "_R_")
                    End If
                Next
                If mvarColumnAxis Is Nothing Then Exit Sub
                With MyGridControl

                    .Redraw = False

                    Dim MyGridRowIdx As Integer
                    Dim MyGridColIdx As Integer
                    Dim MyArrayRowIdx As Integer
                    Dim MyArrayColIdx As Integer


                    Dim mystyle As C1.Win.C1FlexGrid.CellStyle
                    Dim newstyle As C1.Win.C1FlexGrid.CellStyle
                    If Not RangeDirection Then
                        MyArrayRowIdx = mvarFixedRowCount
                        For MyGridRowIdx = 0 To mvarRowCount - 1
                            MyArrayColIdx = mvarFixedColumnCount
                            For MyGridColIdx = 0 To mvarColumnCount - 1
                                Dim tmpcellcontent As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                                Dim tmpmeasure As QueryMeasure = Nothing
                                ' GetType Is compares the exact runtime type, so only user data
                                ' that is exactly an AdomdClient.Cell counts. For every other
                                ' position tmpmeasure stays Nothing and fails the check below.
                                If Not .GetUserData(MyArrayRowIdx, MyArrayColIdx) Is Nothing AndAlso .GetUserData(MyArrayRowIdx, MyArrayColIdx).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then tmpcellcontent = .GetUserData(MyArrayRowIdx, MyArrayColIdx)
                                If Not tmpcellcontent Is Nothing Then
                                    ' GetFastQueryMeasure works out which measure this grid
                                    ' position belongs to. Its name is then compared with the
                                    ' chosen range measure.
                                    tmpmeasure = GetFastQueryMeasure(MyGridControl, MyArrayRowIdx, MyArrayColIdx)
                                End If

                                If Not tmpmeasure Is Nothing AndAlso tmpmeasure.MeasureName = MyCurrentQueryMeasure.MeasureName Then
                                    ' Numeric status comes from the measure, not from the cell. A
                                    ' cell whose Value is Nothing is skipped before any
                                    ' conversion.
                                    If tmpmeasure.IsNumeric AndAlso Not tmpcellcontent.Value Is Nothing Then
                                        For i As Integer = 0 To RangeMinimum.Count - 1
                                            ' A value that cannot be converted leaves the cell
                                            ' uncoloured.
                                            Dim MyMeasure As Double = 0
                                            Try
                                                If Not tmpcellcontent Is Nothing AndAlso Not tmpcellcontent.Value Is Nothing Then
                                                    MyMeasure = CDbl(tmpcellcontent.Value)

                                                Else
                                                    MyMeasure = 0

                                                End If
                                            Catch ex As Exception
                                                Exit For
                                            End Try

                                            ' Same half-open rule as DisplayRanges: the value must
                                            ' be at least the minimum and below the maximum.
                                            If MyMeasure >= RangeMinimum.Item(i) AndAlso MyMeasure < RangeMaximum.Item(i) Then
                                                Try
                                                    mystyle = If(.GetCellStyle(MyArrayRowIdx, MyArrayColIdx), .Styles.Normal)
                                                Catch ex As Exception
                                                End Try
                                                If Not MyGridControl.Styles.Item(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + i.ToString + "_R_") Is Nothing Then
                                                    newstyle = MyGridControl.Styles.Item(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + i.ToString + "_R_")
                                                Else
                                                    Try
                                                        newstyle = MyGridControl.Styles.Add(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + i.ToString + "_R_", mystyle)
                                                        newstyle.ForeColor = RangeForeColor.Item(i)
                                                        newstyle.BackColor = RangeBackColor.Item(i)
                                                    Catch ex As Exception
                                                    End Try
                                                End If
                                                Try
                                                    newstyle.Format = mystyle.Format
                                                    .SetCellStyle(MyArrayRowIdx, MyArrayColIdx, newstyle)
                                                Catch ex As Exception
                                                End Try


                                                ' The first matching band wins, so the remaining
                                                ' bands are not tested for this cell.
                                                Exit For

                                            End If
                                        Next 'Try to find a valid range interval
                                    Else
                                    End If  'Can apply ranges to texts
                                End If  'Not the same measure
                                MyArrayColIdx += 1

                            Next 'X Columns
                            MyArrayRowIdx += 1

                        Next 'X Rows
                    Else
                        ' RangeDirection True uses (min, max]. There are no local Try blocks
                        ' around the style steps here, so an exception in them ends the pass
                        ' through the outer Catch.
                        MyArrayRowIdx = mvarFixedRowCount
                        For MyGridRowIdx = 0 To mvarRowCount - 1
                            MyArrayColIdx = mvarFixedColumnCount
                            For MyGridColIdx = 0 To mvarColumnCount - 1
                                Dim tmpcellcontent As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                                Dim tmpmeasure As QueryMeasure = Nothing
                                If Not .GetUserData(MyArrayRowIdx, MyArrayColIdx) Is Nothing AndAlso .GetUserData(MyArrayRowIdx, MyArrayColIdx).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then tmpcellcontent = .GetUserData(MyArrayRowIdx, MyArrayColIdx)
                                If Not tmpcellcontent Is Nothing Then
                                    tmpmeasure = GetFastQueryMeasure(MyGridControl, MyArrayRowIdx, MyArrayColIdx)
                                End If

                                If Not tmpmeasure Is Nothing AndAlso tmpmeasure.MeasureName = MyCurrentQueryMeasure.MeasureName Then
                                    If tmpmeasure.IsNumeric AndAlso Not tmpcellcontent.Value Is Nothing Then
                                        For i As Integer = 0 To RangeMinimum.Count - 1
                                            ' In this direction too a value that cannot be
                                            ' converted leaves the cell uncoloured.
                                            Dim MyDownValue As Double
                                            Try
                                                ' A conversion failure leaves the band loop, so the
                                                ' cell stays uncoloured and the scan moves on to the
                                                ' next column.
                                                MyDownValue = CDbl(tmpcellcontent.Value)
                                            Catch ex As Exception
                                                Exit For
                                            End Try
                                            If MyDownValue > RangeMinimum.Item(i) AndAlso MyDownValue <= RangeMaximum.Item(i) Then
                                                mystyle = If(.GetCellStyle(MyArrayRowIdx, MyArrayColIdx), .Styles.Normal)
                                                If Not MyGridControl.Styles.Item(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + i.ToString + "_R_") Is Nothing Then
                                                    newstyle = MyGridControl.Styles.Item(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + i.ToString + "_R_")
                                                Else
                                                    newstyle = MyGridControl.Styles.Add(MyCurrentQueryMeasure.MeasureName + "_RANGE_" + i.ToString + "_R_", mystyle)
                                                    newstyle.ForeColor = RangeForeColor.Item(i)
                                                    newstyle.BackColor = RangeBackColor.Item(i)
                                                End If
                                                newstyle.Format = mystyle.Format
                                                .SetCellStyle(MyArrayRowIdx, MyArrayColIdx, newstyle)
                                                Exit For


                                            End If
                                        Next 'Try to find a valid range interval
                                    Else
                                    End If  'Can apply ranges to texts
                                End If  'Not the same measure
                                MyArrayColIdx += 1

                            Next 'X Columns
                            MyArrayRowIdx += 1

                        Next 'X Rows
                    End If

                    ' Painting resumes without autosizing, so column widths stay as they were.
                    .Redraw = True


                End With
            Catch ex As Exception
                MyGridControl.Redraw = True
            End Try

        End Sub
#End Region

        ''' <summary>
        ''' Rewrites row header text. In each fixed column, any cell whose user data is a
        ''' QueryTableParserMember has every occurrence of ReplacementStringRow in its text replaced
        ''' by ReplacementR. Cells with other user data keep their text.
        ''' </summary>
        Public Sub DisplayRowBlanks(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)

            Dim tmp As String
            Dim tmpTableCell As QueryTableCell
            Dim tmpTableParserMember As QueryTableParserMember = Nothing
            If mvarColumnAxis Is Nothing Then Exit Sub
            ' A grid built without mvarDataArray holds ADOMD Member objects in its headers, so the
            ' fast variant checks for that type instead.
            If mvarDataArray Is Nothing Then DisplayFastRowBlanks(MyGridControl, MyIncludeData) : Exit Sub

            tmp = ""
            With MyGridControl
                .Redraw = False
                Try
                    ' Columns form the outer loop and rows the inner one. Every grid row is
                    ' scanned, but only within the fixed columns, so data cells are never changed.
                    For x As Integer = 0 To mvarFixedColumnCount - 1
                        For y As Integer = 0 To MyGridControl.Rows.Count - 1
                            If Not .GetUserData(y, x) Is Nothing AndAlso .GetUserData(y, x).GetType Is GetType(QueryTableParserMember) Then
                                ' A failure on one cell leaves that cell's text unchanged, and the
                                ' scan carries on with the next row.
                                Try
                                    tmp = .GetData(y, x)
                                    ' VB's Replace substitutes every occurrence in the text, not
                                    ' just the first.
                                    tmp = Replace(tmp, ReplacementStringRow, ReplacementR)
                                    .Item(y, x) = tmp
                                Catch ex As Exception

                                End Try
                            End If
                        Next
                    Next

                Catch ex As Exception

                End Try
                ' Redraw is restored after the outer Try, so it is back on even when the scan
                ' fails.
                .Redraw = True
            End With

        End Sub

        ''' <summary>
        ''' Applies the same row header rewrite to grids whose headers hold user data of exactly
        ''' type AdomdClient.Member. It does not check mvarDataArray, so callers can use it
        ''' directly.
        ''' </summary>
        Public Sub DisplayFastRowBlanks(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)

            Dim tmp As String
            Dim tmpTableCell As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
            Dim tmpMember As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
            tmp = ""
            If mvarColumnAxis Is Nothing Then Exit Sub
            With MyGridControl
                .Redraw = False
                For x As Integer = 0 To mvarFixedColumnCount - 1
                    ' Fixed columns hold the row headers; every grid row is visited within them,
                    ' the same scan order as DisplayRowBlanks.
                    For y As Integer = 0 To MyGridControl.Rows.Count - 1
                        tmpTableCell = Nothing
                        Dim tmpMeasure As QueryMeasure = Nothing
                        If Not .GetUserData(y, x) Is Nothing AndAlso .GetUserData(y, x).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                            Try
                                tmp = .GetData(y, x)
                                tmp = Replace(tmp, ReplacementStringRow, ReplacementR)
                                .Item(y, x) = tmp
                            Catch ex As Exception

                            End Try
                        End If

                    Next
                Next
                .Redraw = True
            End With

        End Sub


        ''' <summary>
        ''' Rewrites column header text. In each fixed row, cells whose user data is a
        ''' QueryTableParserMember have ReplacementStringColumn replaced by ReplacementC. When
        ''' mvarDataArray is Nothing the work goes to DisplayFastColumnBlanks.
        ''' </summary>
        Public Sub DisplayColumnBlanks(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)

            Dim tmp As String
            Dim tmpTableCell As QueryTableCell
            Dim tmpTableParserMember As QueryTableParserMember = Nothing
            If mvarColumnAxis Is Nothing Then Exit Sub
            If mvarDataArray Is Nothing Then DisplayFastColumnBlanks(MyGridControl, MyIncludeData) : Exit Sub
            tmp = ""
            With MyGridControl
                .Redraw = False
                If True Then
                    Try
                        ' Rows form the outer loop and columns the inner one, limited to the fixed
                        ' header rows but spanning every grid column.
                        For y As Integer = 0 To mvarFixedRowCount - 1
                            For x As Integer = 0 To MyGridControl.Cols.Count - 1
                                If Not .GetUserData(y, x) Is Nothing AndAlso .GetUserData(y, x).GetType Is GetType(QueryTableParserMember) Then
                                    Try
                                        tmp = .GetData(y, x)
                                        tmp = Replace(tmp, ReplacementStringColumn, ReplacementC)
                                        .Item(y, x) = tmp
                                    Catch ex As Exception

                                    End Try
                                ElseIf Not .GetUserData(y, x) Is Nothing AndAlso .GetUserData(y, x).GetType Is GetType(Server.Heirarchy) Then
                                    ' Reaching a cell whose user data is a Server.Heirarchy stops
                                    ' the scan of the current header row only, and the scan
                                    ' resumes at column 0 of the next fixed row. Example: if
                                    ' column 2 of a row holds a Heirarchy, columns 0 and 1 can be
                                    ' rewritten but columns 3 onward cannot.
                                    Exit For
                                Else
                                End If 'Not a valid cell
                            Next
                        Next

                    Catch ex As Exception

                    End Try
                End If
                ' Redraw is restored outside the Try, so painting resumes even when the header
                ' scan throws.
                .Redraw = True
            End With

        End Sub

    End Class

End Namespace
