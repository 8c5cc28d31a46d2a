' Turns a grid of query cells into a "percent in series" view. ShowPercentInSeriesDataFast_1 sizes
' the grid for summary rows and columns. It then divides each numeric cell by the total of its
' series, which is its column when measures sit on axis 0 and its row when they sit on axis 1.
' After that it calls the header, summary, filter and formatting helpers. The style helpers keep
' one named grid style per measure, so every cell of a measure shares that style's formatting.
' SetPartialViewFilterFormatedView sets column data types and formats, and
' MeasuresInROWRightColumn writes an averaged value into the first right summary column.
#Region " Imports "

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource

#End Region


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryStaticResult
        Implements ITableResult


#Region " Private Variables "


#End Region

#Region " Private Functions "

        ''' <summary>
        ''' Grid counts (mvarRowCount, mvarFixedRowCount and the others) must already describe the
        ''' query result, because every index range below is derived from them. Cell values are read
        ''' from the QueryStaticReportCell kept as each cell's user data, not from the displayed
        ''' text. This is why overwriting a cell's displayed value with its fraction never changes
        ''' what later passes read.
        ''' </summary>
        Private Sub ShowPercentInSeriesDataFast_1(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing) Implements ITableResult.ShowPercentInSeriesDataFast

            Dim cStyle As C1.Win.C1FlexGrid.CellStyle = Nothing

            ' With no column hierarchies the method returns before touching the grid, so its size,
            ' styles and redraw state stay as they were.
            If mvarColumnHeirarchies Is Nothing Then
                Exit Sub
            Else
                mvarSumRowCount = 0
                mvarSumColumnCount = 0
                If mvarColumnHeirarchies Is Nothing Then
                    Exit Sub
                End If
                ' Example: with 3 query measures on axis 0, the grid gets 1 extra bottom row and 3
                ' extra right columns. On axis 1 it gets 3 extra rows and 1 extra column. Any
                ' other axis value leaves both counts at zero, and neither branch of the second
                ' Select runs.
                Select Case MeasureAxisPosition
                    Case 0
                        mvarSumRowCount = 1
                        mvarSumColumnCount = QueryMeasures.Count
                    Case 1
                        mvarSumRowCount = QueryMeasures.Count
                        mvarSumColumnCount = 1
                End Select

                With MyGridControl
                    ' Summary rows and columns sit after the data, which is why every loop below
                    ' stops at Count minus the summary count minus 1.
                    .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                    .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
                End With
                Dim myCellStyleBottom As C1.Win.C1FlexGrid.CellStyle = Nothing
                Dim myCellStyleRight As C1.Win.C1FlexGrid.CellStyle = Nothing
                Dim myCellStyleBottomRight As C1.Win.C1FlexGrid.CellStyle = Nothing
                Dim myCellStyleCOLFIXED_extra As C1.Win.C1FlexGrid.CellStyle = Nothing
                Dim myCellStyleROWFIXED_extra As C1.Win.C1FlexGrid.CellStyle = Nothing

                ' The five styles are built once and then handed to the header and summary helpers
                ' of whichever branch runs.
                myCellStyleBottom = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
                myCellStyleRight = StyleRight(MyGridControl, "QuerySumsRightStyle")
                myCellStyleBottomRight = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")
                myCellStyleCOLFIXED_extra = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
                myCellStyleROWFIXED_extra = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

                Dim i As Integer
                Select Case MeasureAxisPosition
                    Case 0
                        Try
                            With MyGridControl
                                ' Redraw stays off during the bulk cell edits. It is switched back
                                ' on after the Select, even when a catch has already reported an
                                ' error.
                                .Redraw = False

                                AllowMerge(MyGridControl)
                                MeasuresInCOLSsetFixedCols(MyGridControl, myCellStyleROWFIXED_extra, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SERIES)
                                MeasuresInCOLSsetFixedRows(MyGridControl, myCellStyleCOLFIXED_extra)
                                ' Sums are recalculated only in this axis 0 branch. The axis 1
                                ' branch has no such call.
                                CalculateNewSums(MyGridControl)
                                Dim j As Integer
                                Dim r As Integer
                                i = mvarFixedRowCount
                                ' Each data column is one series. The first pass must finish the
                                ' column total before the second pass can divide any cell by it.
                                For j = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    Dim tempSum As Double = 0
                                    For r = i To .Rows.Count - mvarSumRowCount - 1
                                        ' Hidden rows add nothing to the total and are skipped
                                        ' again in the second pass. Percentages are therefore
                                        ' relative to the visible rows only, and hidden cells keep
                                        ' their previous values.
                                        If .Rows.Item(r).Visible = False Then Continue For
                                        Dim myQsrc As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = Nothing
                                        Dim myqm As QueryMeasure = Nothing
                                        ' The type test is an exact match, so user data of any
                                        ' other type, including a derived type, is ignored for
                                        ' that cell.
                                        If (Not (.GetUserData(r, j)) Is Nothing AndAlso .GetUserData(r, j).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
                                            myQsrc = DirectCast(.GetUserData(r, j), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                                        End If
                                        If Not (myQsrc Is Nothing) Then
                                            myqm = GetFastQueryMeasure(MyGridControl, r, j)
                                        End If
                                        ' Only non-null cells of numeric measures add to the
                                        ' total. A value CDbl cannot convert throws, and the outer
                                        ' Catch then reports it.
                                        If (Not (myqm Is Nothing)) AndAlso (myqm.IsNumeric) AndAlso (Not myQsrc.CellIsNull) Then
                                            Dim TempDouble As Double = CDbl(myQsrc.CellValue)
                                            tempSum += TempDouble

                                        End If

                                    Next
                                    For r = i To .Rows.Count - mvarSumRowCount - 1
                                        If .Rows.Item(r).Visible = False Then Continue For
                                        Dim myQsrc As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = Nothing
                                        Dim myqm As QueryMeasure = Nothing
                                        If (Not (.GetUserData(r, j)) Is Nothing AndAlso .GetUserData(r, j).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
                                            myQsrc = DirectCast(.GetUserData(r, j), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                                        End If
                                        If (Not (myQsrc Is Nothing)) Then
                                            myqm = GetFastQueryMeasure(MyGridControl, r, j)
                                        End If
                                        If (Not (myqm Is Nothing)) Then
                                            ' The cell's current style is read first so the
                                            ' percentage style can be derived from it.
                                            cStyle = .GetCellStyle(r, j)

                                            If myqm.IsNumeric Then
                                                ' Example: visible values 20, 30 and 50 give a total
                                                ' of 100, so the cells become 0.2, 0.3 and 0.5. A
                                                ' null cell, or any cell when the total is 0, is set
                                                ' to 0, so no division by zero happens.
                                                If (Not myQsrc.CellIsNull) AndAlso tempSum <> 0 Then
                                                    Dim TempDouble As Double = CDbl(myQsrc.CellValue) / tempSum
                                                    .Item(r, j) = TempDouble
                                                    cStyle = GetAndSetPercentageCellStyle(MyGridControl, myqm, r, j, cStyle, "This_diss_data_cell_PSER_")
                                                Else
                                                    .Item(r, j) = 0
                                                    cStyle = GetAndSetPercentageCellStyle(MyGridControl, myqm, r, j, cStyle, "This_diss_data_cell_PSER_")
                                                End If
                                            Else
                                                ' Cells of non-numeric measures are not divided but
                                                ' handed to MyCellIfNotValue.
                                                MyCellIfNotValue(MyGridControl, r, j, myQsrc, myqm)

                                            End If
                                        End If
                                        If Not cStyle Is Nothing Then
                                            .SetCellStyle(r, j, cStyle)
                                        End If
                                        ' cStyle is cleared so a style fetched for one cell is
                                        ' never applied to a following cell that has no measure.
                                        cStyle = Nothing
                                    Next r
                                Next j
                                ' Right, bottom and corner summaries are filled only after every
                                ' data cell holds its fraction.
                                MeasuresInCOLSdataRight(MyGridControl, myCellStyleRight, "This_PSER_Style_Right_", "PSER")
                                MeasuresInCOLSdataBottom(MyGridControl, myCellStyleBottom, "This_PSER_Style_Bottom", "PSER")
                                MeasuresInCOLS_NOTHING_Right_corner(MyGridControl, myCellStyleBottomRight, "None", "SUM")

                                ' Filtering is switched on only in this axis 0 branch.
                                SetFiltersOnGridOn(MyGridControl)

                                ' The "%" mode gives numeric data columns the format "0.00%", so a
                                ' stored 0.2 displays as 20.00%.
                                SetPartialViewFilterFormatedView(MyGridControl, "%")
                                RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, Nothing, Nothing, "%")

                            End With
                        Catch e As Exception
                            ' The error is reported and not rethrown, so the caller never sees it
                            ' and the grid keeps whatever was written before the failure.
                            ErrorMessage("Percent In Series - Fast View", e.Message, "Axis 0")
                        End Try
                    Case 1
                        Try
                            With MyGridControl

                                .Redraw = False
                                AllowMerge(MyGridControl)
                                MeasuresInROWSsetFixedRows(MyGridControl, myCellStyleCOLFIXED_extra, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_PERCENT_SERIES)
                                MeasuresInROWSsetFIXEDCols(MyGridControl, myCellStyleROWFIXED_extra)
                                Dim j As Integer
                                Dim r As Integer
                                i = mvarFixedRowCount
                                Try
                                    ' Each data row is one series. Unlike the axis 0 branch,
                                    ' column visibility is not checked, so every data column
                                    ' counts toward the row total.
                                    For r = i To .Rows.Count - mvarSumRowCount - 1
                                        Dim tempSum As Double = 0
                                        For j = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                            Dim myQsrc As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = Nothing
                                            Dim myqm As QueryMeasure = Nothing
                                            If (Not (.GetUserData(r, j)) Is Nothing AndAlso .GetUserData(r, j).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
                                                myQsrc = DirectCast(.GetUserData(r, j), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                                            End If
                                            If (Not (myQsrc Is Nothing)) Then
                                                myqm = GetFastQueryMeasure(MyGridControl, r, j)
                                            End If
                                            ' Because of AndAlso, myQsrc is dereferenced only when
                                            ' myqm was found, and myqm is only ever set when
                                            ' myQsrc is not Nothing.
                                            If (Not (myqm Is Nothing)) AndAlso (Not myQsrc.CellIsNull) AndAlso (myqm.IsNumeric) Then
                                                Dim TempDouble As Double = CDbl(myQsrc.CellValue)
                                                tempSum += TempDouble

                                            End If

                                        Next
                                        For j = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                            Dim myQsrc As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = Nothing
                                            Dim myqm As QueryMeasure = Nothing
                                            If (Not (.GetUserData(r, j)) Is Nothing AndAlso .GetUserData(r, j).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)) Then
                                                myQsrc = DirectCast(.GetUserData(r, j), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell)
                                            End If
                                            If (Not (myQsrc Is Nothing)) Then
                                                myqm = GetFastQueryMeasure(MyGridControl, r, j)
                                            End If
                                            If (Not (myqm Is Nothing)) Then
                                                cStyle = .GetCellStyle(r, j)

                                                If myqm.IsNumeric Then
                                                    ' Same rule as the column case: a null cell or a
                                                    ' zero row total stores 0 instead of dividing.
                                                    If (Not myQsrc.CellIsNull) AndAlso tempSum <> 0 Then
                                                        Dim TempDouble As Double = CDbl(myQsrc.CellValue) / tempSum
                                                        .Item(r, j) = TempDouble
                                                        cStyle = GetAndSetPercentageCellStyle(MyGridControl, myqm, r, j, cStyle, "This_diss_data_cell_PSER_")
                                                    Else
                                                        .Item(r, j) = 0
                                                        cStyle = GetAndSetPercentageCellStyle(MyGridControl, myqm, r, j, cStyle, "This_diss_data_cell_PSER_")
                                                    End If
                                                Else
                                                    MyCellIfNotValue(MyGridControl, r, j, myQsrc, myqm)
                                                End If
                                            End If
                                            If Not cStyle Is Nothing Then
                                                .SetCellStyle(r, j, cStyle)
                                            End If
                                            cStyle = Nothing
                                        Next j
                                    Next r
                                Catch ex As Exception
                                    ' The rethrow reaches the outer Catch, which reports "Axis 1".
                                    ' The summary calls after this Try are then skipped.
                                    Throw
                                End Try
                                ' This branch does not enable filtering or set the "%" column
                                ' formats.
                                MeasuresInROWS_PercentInSeries_dataRight(MyGridControl, myCellStyleRight, "None", "SUM")
                                MeasuresInROWS_PercentInSeries_dataBottom(MyGridControl, myCellStyleBottom, "None", "SUM")
                                MeasuresInROWS_NOTHING_Right_corner(MyGridControl, myCellStyleBottomRight, "None", "SUM")
                            End With
                        Catch e As Exception
                            ErrorMessage("Percent In Series - Fast View", e.Message, "Axis 1")
                        End Try
                End Select
                ' Runs after both branches, whether or not an error was caught.
                MyGridControl.Redraw = True
            End If
        End Sub

        ''' <summary>
        ''' Gives a cell the shared per-measure style named by prefix plus measure name, for example
        ''' "My_Style_Sales". Any change made here to that style affects every cell already using
        ''' it. Errors are reported through ErrorMessage and not rethrown.
        ''' </summary>
        Private Sub SetOnlyCellStyleSubTotalsOnly(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal StyleStrig As String = "My_Style_")

            Try
                Dim MyStyle As C1.Win.C1FlexGrid.CellStyle
                If (Not ThisGrid.Styles.Item(StyleStrig & ThisQM.MeasureName) Is Nothing) Then
                    MyStyle = ThisGrid.Styles.Item(StyleStrig & ThisQM.MeasureName)
                    ' An existing style takes only these four properties from cStyle. Its font and
                    ' any other settings keep their earlier values.
                    MyStyle.ForeColor = cStyle.ForeColor
                    MyStyle.BackColor = cStyle.BackColor
                    MyStyle.TextAlign = cStyle.TextAlign
                    MyStyle.TextDirection = cStyle.TextDirection
                Else
                    MyStyle = ThisGrid.Styles.Add((StyleStrig & ThisQM.MeasureName), cStyle)
                End If

                ' Without FormatStringToUse the format is cleared for numeric and non-numeric
                ' measures alike. SetOnlyCellStyleSubTotals falls back to "n" in the numeric case
                ' instead.
                If ThisQM.FormatStringToUse <> "" Then
                    MyStyle.Format = ThisQM.FormatStringToUse
                Else
                    If ThisQM.IsNumeric Then
                        MyStyle.Format = ""
                    Else
                        MyStyle.Format = ""
                    End If
                End If
                ThisGrid.SetCellStyle(Row, Column, MyStyle)

                ' The row only grows, to the font height plus RowHeightConstant. It is never
                ' shrunk.
                If (MyStyle.Font.Height + RowHeightConstant) > ThisGrid.Rows(Row).Height Then
                    ThisGrid.Rows(Row).Height = MyStyle.Font.Height + RowHeightConstant
                End If
            Catch ex As Exception
                ErrorMessage("Set Only Cell Style", ex.Message, " ")
            End Try

        End Sub


        ''' <summary>
        ''' Turns off the grid's built-in column filtering.
        ''' </summary>
        Private Sub SetFiltersOnGridOff(ByRef ThisgridControl As C1.Win.C1FlexGrid.C1FlexGrid) Implements ITableResult.SetFiltersOnGridOff
            ThisgridControl.AllowFiltering = False
        End Sub

        ''' <summary>
        ''' Turns on the grid's built-in column filtering. Only the axis 0 percent view calls it in
        ''' this code.
        ''' </summary>
        Private Sub SetFiltersOnGridOn(ByRef ThisgridControl As C1.Win.C1FlexGrid.C1FlexGrid) Implements ITableResult.SetFiltersOnGridOn
            ThisgridControl.AllowFiltering = True
        End Sub

        ''' <summary>
        ''' Uses the same style naming as SetOnlyCellStyleSubTotalsOnly. An existing style is reused
        ''' unchanged, and cStyle only seeds a style that does not exist yet.
        ''' </summary>
        Private Sub SetOnlyCellStyleSubTotals(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal StyleStrig As String = "My_Style_")
            Try

                Dim MyStyle As C1.Win.C1FlexGrid.CellStyle

                If Not ThisGrid.Styles.Item(StyleStrig & ThisQM.MeasureName) Is Nothing Then

                    MyStyle = ThisGrid.Styles.Item(StyleStrig & ThisQM.MeasureName)

                Else

                    MyStyle = ThisGrid.Styles.Add((StyleStrig & ThisQM.MeasureName), cStyle)

                End If
                ' Example: a numeric measure with no FormatStringToUse gets "n". A non-numeric
                ' measure always gets an empty format.
                If ThisQM.IsNumeric Then
                    If ThisQM.FormatStringToUse <> "" Then
                        MyStyle.Format = ThisQM.FormatStringToUse
                    Else
                        MyStyle.Format = "n"
                    End If
                Else
                    MyStyle.Format = ""
                End If
                ThisGrid.SetCellStyle(Row, Column, MyStyle)
                If (MyStyle.Font.Height + RowHeightConstant) > ThisGrid.Rows(Row).Height Then
                    ThisGrid.Rows(Row).Height = MyStyle.Font.Height + RowHeightConstant
                End If

            Catch ex As Exception
                ErrorMessage("Set Only Cell Style", ex.Message, " ")
            End Try
        End Sub

        ''' <summary>
        ''' Sets DataType and Format for each data column, which the grid uses when it displays and
        ''' filters. A FormatString other than "", "%", "I" or "D" leaves the data columns
        ''' untouched.
        ''' </summary>
        Private Sub SetPartialViewFilterFormatedView(ByRef ThisControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal FormatString As String = "")
            Dim Myqm As QueryMeasure = Nothing

            Dim I As Integer = 0
            Dim K As Integer = 0
            Dim h As Integer = 0
            ' K walks the data columns from the first one. Each column's measure is taken from the
            ' cell in the first data row, h.
            K = mvarFixedColumnCount
            h = mvarFixedRowCount
            If FormatString = "" Then

                For I = 0 To mvarColumnCount - 1
                    Myqm = GetFastQueryMeasure(ThisControl, h, K)
                    If Not Myqm Is Nothing Then
                        ThisControl.Cols(K).DataType = Myqm.MeasureSystemType
                        ThisControl.Cols(K).Format = Myqm.FormatStringOriginal
                    Else
                        ' A column whose measure cannot be found is treated as Decimal with two
                        ' decimals.
                        ThisControl.Cols(K).DataType = GetType(System.Decimal)
                        ThisControl.Cols(K).Format = "#0.00"
                    End If
                    K += 1
                Next
            ElseIf FormatString = "%" Then

                For I = 0 To mvarColumnCount - 1
                    Myqm = GetFastQueryMeasure(ThisControl, h, K)
                    If Not Myqm Is Nothing Then
                        ThisControl.Cols(K).DataType = Myqm.MeasureSystemType
                        If Myqm.IsNumeric Then

                            ThisControl.Cols(K).Format = "0.00%"
                        Else
                            ThisControl.Cols(K).Format = Myqm.FormatStringOriginal
                        End If
                    Else
                        ThisControl.Cols(K).DataType = GetType(System.Decimal)
                        ThisControl.Cols(K).Format = "#0.00"
                    End If
                    K += 1
                Next
            ElseIf FormatString = "I" Then

                For I = 0 To mvarColumnCount - 1
                    Myqm = GetFastQueryMeasure(ThisControl, h, K)
                    If Not Myqm Is Nothing Then
                        ThisControl.Cols(K).DataType = Myqm.MeasureSystemType
                        If Myqm.IsNumeric Then

                            ' "I" mode shows numeric columns, and columns without a measure, as
                            ' whole numbers.
                            ThisControl.Cols(K).Format = "#0"
                        Else
                            ThisControl.Cols(K).Format = Myqm.FormatStringOriginal
                        End If
                    Else
                        ThisControl.Cols(K).DataType = GetType(System.Decimal)
                        ThisControl.Cols(K).Format = "#0"
                    End If
                    K += 1
                Next
            ElseIf FormatString = "D" Then
                ' Builds a "||"-separated list of measure names, for example "Sales||Cost". A name
                ' that throws while being read is left out silently.
                Dim Temp As String = ""
                For I = 0 To QueryMeasures.Count - 1
                    Try
                        If I > 0 Then
                            Temp += "||" + QueryMeasures.Item(I).MeasureName
                        Else
                            Temp += QueryMeasures.Item(I).MeasureName
                        End If
                    Catch ex As System.Exception

                    End Try
                Next
                ' Any error in this loop stops the remaining columns silently. Columns already set
                ' keep their formats.
                Try
                    For I = 0 To mvarColumnCount - 1
                        Myqm = GetFastQueryMeasure(ThisControl, h, K)
                        If Not Myqm Is Nothing Then
                            ' Contains ignores case but Replace matches case. Matching is by
                            ' whole name between "||" delimiters, so a name contained in another
                            ' name does not count as found.
                            If ("||" & Temp & "||").ToUpper.Contains("||" & Myqm.MeasureName.ToUpper & "||") Then
                                ' Example: Temp "Sales||Cost" becomes "||||Cost||". The first
                                ' Sales column gets its original format, and a later Sales column
                                ' is no longer found, so it gets "0.00%" if the measure is
                                ' numeric.
                                Temp = Replace("||" & Temp & "||", "||" & Myqm.MeasureName & "||", "||||")
                                ThisControl.Cols(K).DataType = Myqm.MeasureSystemType
                                ThisControl.Cols(K).Format = Myqm.FormatStringOriginal
                            Else
                                ThisControl.Cols(K).DataType = Myqm.MeasureSystemType
                                If Myqm.IsNumeric Then

                                    ThisControl.Cols(K).Format = "0.00%"
                                Else
                                    ThisControl.Cols(K).Format = Myqm.FormatStringOriginal
                                End If
                            End If
                        Else
                            ThisControl.Cols(K).DataType = GetType(System.Decimal)
                            ThisControl.Cols(K).Format = "#0.00"
                        End If
                        K += 1
                    Next
                Catch ex As System.Exception

                End Try

            End If

            ' Fixed header columns from index 1 on become text columns with no format. Column 0 is
            ' left as it is.
            For I = 1 To mvarFixedColumnCount - 1
                ThisControl.Cols(I).DataType = GetType(System.String)
                ThisControl.Cols(I).Format = ""
            Next
        End Sub

#Region " Measures in columns - All for the fast View with No ZEROs "

        ''' <summary>
        ''' Writes a right-column value only when ThisQM and ThisQM_1 name the same measure and
        ''' myFound is set. Otherwise the grid is not changed.
        ''' </summary>
        Private Sub MeasuresInROWRightColumn(ByRef Thisgrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal ThisQM_1 As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal myFound As Boolean, ByVal mysum As Double, ByVal mycount As Double, ByVal MYStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal Stringformat As String = "My_Right_Style_")

            Dim CellStyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            If Not ThisQM Is Nothing AndAlso ThisQM.MeasureName.Equals(ThisQM_1.MeasureName) Then
                If myFound Then
                    CellStyle = MYStyle
                    If ThisQM_1.IsNumeric Then
                        Try


                            ' The written value is the mean, for example 150 / 3 = 50. With
                            ' mycount 0 the raw sum is written unchanged.
                            If mycount <> 0 Then
                                mysum = mysum / mycount
                            End If

                            ' Index mvarColumnCount + mvarFixedColumnCount is the first column
                            ' after the data, meaning the first right summary column.
                            Thisgrid.Item(Row, mvarColumnCount + mvarFixedColumnCount) = mysum
                            Thisgrid.SetUserData(Row, (mvarColumnCount + mvarFixedColumnCount), mysum)  ' will help to copy and paste
                            ' The per-measure style name is the prefix plus the measure name. It
                            ' is created from MYStyle only if it does not exist yet.
                            If (Not Thisgrid.Styles.Item(Stringformat & ThisQM.MeasureName) Is Nothing) Then

                                CellStyle = Thisgrid.Styles.Item(Stringformat & ThisQM.MeasureName)

                            Else

                                CellStyle = Thisgrid.Styles.Add((Stringformat & ThisQM.MeasureName), MYStyle)

                            End If

                            If ThisQM.FormatStringToUse <> "" Then
                                CellStyle.Format = ThisQM.FormatStringToUse
                            Else
                                CellStyle.Format = "n"
                            End If
                            Thisgrid.SetCellStyle(Row, (mvarColumnCount + mvarFixedColumnCount), CellStyle)
                        Catch ex As Exception

                        End Try
                    End If
                    ' Applied again outside the Try, so a non-numeric measure, or a numeric one
                    ' whose styling failed, still gets a style, either MYStyle or the named style.
                    Thisgrid.SetCellStyle(Row, (mvarColumnCount + mvarFixedColumnCount), CellStyle)
                    ' As in the other style helpers, the row height only grows to fit the font.
                    If (CellStyle.Font.Height + RowHeightConstant) > Thisgrid.Rows(Row).Height Then
                        Thisgrid.Rows(Row).Height = CellStyle.Font.Height + RowHeightConstant
                    End If

                End If
            End If

        End Sub

#End Region

#End Region

    End Class


End Namespace
