' Computes and formats the total cells of a static query result shown in a C1FlexGrid, where each
' data cell's user data is a QueryStaticReportCell and each cell maps to a QueryMeasure. The grid
' layout comes from shared fields: fixed header rows and columns, mvarRowCount by mvarColumnCount
' data cells, then mvarSumRowCount and mvarSumColumnCount total rows and columns. The
' MeasuresInCOLS routines write data values and build a SUM, AVG or PSER total column on the right
' (one per measure, in QueryMeasures order) and a total row at the bottom, skipping hidden rows.
' PSER totals divide by NovaSuma, which reads FilteredSum while the grid is filtered, so
' CalculateNewSums must run first for those percentages to reflect only visible rows.
Option Strict Off
Option Explicit On
Imports Microsoft.AnalysisServices.AdomdClient
Imports Microsoft.VisualBasic
Imports GarroTix.Orion
Imports C1.Win.C1FlexGrid
Imports System.Drawing
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements ITableResult


#Region "Internal variables"

#End Region
#Region "Internal Variables for formating"


#End Region

    ''' <summary>
    ''' Fills the first total column of a row whose measure is named in the last fixed column.
    ''' Whatever the operation, it writes mysum / mycount, e.g. 30 and 4 give 7.5, and skips the
    ''' value when mycount is 0. It then gives the cell a style named Stringformat plus the measure
    ''' name.
    ''' </summary>
    Private Sub MeasuresInROWCorner(ByRef Thisgrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal myFound As Boolean, ByVal mysum As Double, ByVal mycount As Double, ByVal MYStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal Stringformat As String = "My_Right_Style_", Optional ByVal TipOperacije As String = "SUM")
        ' Keeps corner styles separate from the ordinary total styles, e.g. the default gives
        ' "My_Right_Style_Corner_" plus the measure name.
        Stringformat += "Corner_"
        If myFound = True Then
            Dim CurStyle As C1.Win.C1FlexGrid.CellStyle = MYStyle
            ' Drops the last three characters of the row label to get the measure name. A label
            ' shorter than three characters makes Substring throw.
            Dim MeasureCellInfo As String = Thisgrid.Item(Row, mvarFixedColumnCount - 1).ToString.Substring(0, Thisgrid.Item(Row, mvarFixedColumnCount - 1).ToString.Length - 3)
            ' Tries the MDX-style unique name first, e.g. "Sales" becomes "[Measures].[Sales]".
            ' When that yields Nothing, the loop below matches the label against each measure's
            ' caption instead.
            Dim qm As QueryMeasure = QueryMeasures(String.Format("[Measures].[{0}]", MeasureCellInfo))
            If qm Is Nothing Then
                For Each item As QueryMeasure In QueryMeasures
                    If MeasureCellInfo = item.MeasureCaption Then
                        qm = item
                        Exit For
                    End If
                Next

            End If

            Dim i As Integer
            ' Finds the position of the resolved measure in QueryMeasures so its format string and
            ' named style are used. When qm is still Nothing no iteration matches, and MYStyle is
            ' applied as is.
            For i = 0 To QueryMeasures.Count - 1
                If Not qm Is Nothing AndAlso qm.MeasureName.Equals(QueryMeasures(i).MeasureName) = True Then
                    If qm.IsNumeric Then
                        If mycount <> 0 Then
                            Thisgrid.Item(Row, Thisgrid.Cols.Count - mvarSumColumnCount) = mysum / mycount
                        End If

                    End If
                    ' Reuses an existing named style. Otherwise it creates one based on the
                    ' current style, so later calls for the same measure share a single style
                    ' object.
                    If Not Thisgrid.Styles.Item(Stringformat & QueryMeasures(i).MeasureName) Is Nothing Then
                        CurStyle = Thisgrid.Styles.Item(Stringformat & QueryMeasures(i).MeasureName)
                    Else
                        CurStyle = Thisgrid.Styles.Add(Stringformat & QueryMeasures(i).MeasureName, CurStyle)
                    End If
                    ' An empty format string falls back to the "n" numeric format.
                    If Not QueryMeasures(i).FormatStringToUse = "" Then
                        CurStyle.Format = QueryMeasures(i).FormatStringToUse
                    Else
                        CurStyle.Format = "n"
                    End If
                    ' For "PSET" the format becomes a percent, overriding the measure's own
                    ' format.
                    If TipOperacije = "PSET" Then CurStyle.Format = "0.00%"
                    Thisgrid.SetCellStyle(Row, Thisgrid.Cols.Count - mvarSumColumnCount, CurStyle)
                    Exit For
                End If
            Next i
            ' Runs whether or not a measure matched, so the total cell always ends up with a
            ' style, at least the one passed in.
            Thisgrid.SetCellStyle(Row, Thisgrid.Cols.Count - mvarSumColumnCount, CurStyle)

            ' Grows the row when the style's font plus RowHeightConstant is taller than the row,
            ' and never shrinks it.
            If CurStyle.Font.Height + RowHeightConstant > Thisgrid.Rows.Item(Row).Height Then Thisgrid.Rows.Item(Row).Height = CurStyle.Font.Height + RowHeightConstant

        End If
    End Sub

    ''' <summary>
    ''' Refreshes FilteredSum and FilteredAverage of each numeric measure. When the grid is
    ''' filtered, they are recomputed from the visible cells. Otherwise they are copied from the
    ''' unfiltered totals. Any exception ends the whole pass with a message box, so measures after
    ''' the failing one keep their old values.
    ''' </summary>
    Private Sub CalculateNewSums(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        Try
            Dim CellSum As Double = 0.0
            Dim tempCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell
            With ThisGrid
                If IsGridFiltered Then
                    For Each qm As QueryMeasure In QueryMeasures
                        CellSum = 0
                        Dim cellsCount As Integer = 0
                        Dim FastMeasure As QueryMeasure = Nothing
                        If qm.IsNumeric Then
                            ' A column counts as belonging to a measure when its first data row
                            ' resolves to that measure. Every visible row of that column is then
                            ' added to the measure's sum.
                            For j As Integer = mvarFixedColumnCount To mvarColumnCount + mvarFixedColumnCount - 1
                                FastMeasure = GetFastQueryMeasure(ThisGrid, mvarFixedRowCount, j)
                                If Not FastMeasure Is Nothing AndAlso FastMeasure.MeasureName = qm.MeasureName Then
                                    For i As Integer = mvarFixedRowCount To mvarRowCount + mvarFixedRowCount - 1
                                        ' Hidden rows are the filtered-out ones, so they are left
                                        ' out of the sum and the count.
                                        If Not .Rows(i).Visible Then Continue For
                                        tempCell = Nothing
                                        ' The exact type check accepts only QueryStaticReportCell,
                                        ' not a derived type. Cells with other user data are
                                        ' neither summed nor counted.
                                        If (Not ThisGrid.GetUserData(i, j) Is Nothing) AndAlso ThisGrid.GetUserData(i, j).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then tempCell = ThisGrid.GetUserData(i, j)
                                        If Not tempCell Is Nothing Then
                                            CellSum += CDbl(tempCell.CellValue)
                                            cellsCount += 1
                                        End If
                                    Next
                                End If
                            Next
                            Me.QueryMeasures.Item(qm.MeasureName).FilteredSum = CellSum
                            ' The average divides by the counted visible cells, e.g. 10, 20 and 30
                            ' give a sum of 60 and an average of 20. With no cells counted, the
                            ' previous FilteredAverage stays.
                            If cellsCount <> 0 Then QueryMeasures.Item(qm.MeasureName).FilteredAverage = CellSum / cellsCount
                        End If
                    Next
                Else
                    For Each qm As QueryMeasure In QueryMeasures
                        CellSum = 0
                        If qm.IsNumeric Then
                            ' Unfiltered, the filtered sum equals the full total, and the average
                            ' uses MeasureTrueCellCount, e.g. 200 over 8 cells gives 25.
                            QueryMeasures.Item(qm.MeasureName).FilteredSum = QueryMeasures.Item(qm.MeasureName).MeasureTotalSum
                            If QueryMeasures.Item(qm.MeasureName).MeasureTrueCellCount <> 0 Then QueryMeasures.Item(qm.MeasureName).FilteredAverage = QueryMeasures.Item(qm.MeasureName).MeasureTotalSum / QueryMeasures.Item(qm.MeasureName).MeasureTrueCellCount
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CalculateNewSums Static QSR 8711", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Gives the denominator for PSER percentages: the visible-row sum while filtered, else the
    ''' full total. If an exception is caught, the function returns its default of 0, and the caller
    ''' then skips the division.
    ''' </summary>
    Private Function NovaSuma(ByVal qm As QueryMeasure) As Double
        Try

            If Me.IsGridFiltered Then
                NovaSuma = qm.FilteredSum
            Else
                NovaSuma = qm.MeasureTotalSum
            End If
        Catch ex As Exception
            MessageBox.Show("NovaSuma Static QSR 8728", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
    ''' <summary>
    ''' For each measure and each visible data row, rewrites the row's cells of that measure and
    ''' builds that measure's total in its own column after the data columns. For "PSER" the data
    ''' cells are left as they are and only the percentage total is written. An exception stops all
    ''' remaining rows and measures.
    ''' </summary>
    Private Sub MeasuresInCOLSdataRight(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")
        Dim i, j, k As Integer
        Dim found As Boolean
        Dim result As Double
        Dim mycount As Integer = 0
        Dim NumericFormat As Boolean = False
        Dim sum As Double
        Dim StartValue As Double = 0.0

        Try
            For i = 0 To Me.QueryMeasures.Count - 1
                k = mvarFixedRowCount
                NumericFormat = QueryMeasures(i).IsNumeric
                ' Skips the total rows at the bottom and every hidden row.
                For j = mvarFixedRowCount To ThisGrid.Rows.Count - mvarSumRowCount - 1
                    If Not ThisGrid.Rows.Item(j).Visible Then Continue For
                    Dim MyMeasure As QueryMeasure
                    sum = 0
                    found = False
                    ' sum, found, mycount and TieTotal restart for each row, so each total covers
                    ' only that row's cells for measure i.
                    mycount = 0
                    Dim TieTotal As Boolean = False
                    ' Scans only data columns, stopping before the total columns, so earlier
                    ' totals never feed back into a sum.
                    For k = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1
                        Dim ThisTableCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = Nothing
                        MyMeasure = Nothing

                        ' Only cells holding exactly a QueryStaticReportCell are looked up. Any
                        ' other cell leaves MyMeasure Nothing and is ignored.
                        If (Not ThisGrid.GetUserData(j, k) Is Nothing) AndAlso ThisGrid.GetUserData(j, k).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then ThisTableCell = ThisGrid.GetUserData(j, k)
                        If Not ThisTableCell Is Nothing Then
                            MyMeasure = GetFastQueryMeasure(ThisGrid, j, k)
                        End If

                        If Not MyMeasure Is Nothing AndAlso MyMeasure.MeasureName.Equals(QueryMeasures(i).MeasureName) = True Then
                            found = True
                            ' Counts every cell of the measure, null ones included, so an AVG over
                            ' 10, null and 20 gives 30 / 3 = 10.
                            mycount += 1

                            If MyMeasure.IsNumeric Then 'you have numeric measures
                                ' A null cell, or a measure whose grand total is 0, is blanked and
                                ' does not set TieTotal. A row with only such cells therefore gets
                                ' no total value, only a style.
                                If ThisTableCell.CellIsNull OrElse QueryMeasures(i).MeasureTotalSum = 0 Then
                                    If TipOperacije <> "PSER" Then ThisGrid.Item(j, k) = Nothing
                                Else
                                    found = True
                                    TieTotal = True
                                    ' First case (SUM)
                                    result = ThisTableCell.CellValue - StartValue
                                    ' StartValue stays 0.0, so result is the cell value itself.
                                    sum = sum + result

                                    If TipOperacije <> "PSER" Then ThisGrid.Item(j, k) = result

                                End If

                            Else
                                ' If nonnumeric
                                If TipOperacije <> "PSER" Then Me.MyCellIfNotValue(ThisGrid, j, k, ThisTableCell, Me.QueryMeasures(i))
                            End If

                            ' Applies the measure's "My_Style_" style to each data cell it
                            ' touched.
                            If TipOperacije <> "PSER" Then Me.GetAndSetCellStyle(ThisGrid, Me.QueryMeasures(i), j, k, "My_Style_")
                        End If
                    Next k
                    ' ******************************** update total column
                    If TipOperacije = "SUM" Then

                        If found Then
                            If NumericFormat AndAlso TieTotal Then
                                ' Total columns follow the data columns in measure order, e.g.
                                ' with 2 fixed and 6 data columns, measure 1's total goes to
                                ' column 9. The sum is also stored as the cell's user data.
                                ThisGrid.Item(j, mvarColumnCount + mvarFixedColumnCount + i) = sum
                                ThisGrid.SetUserData(j, mvarColumnCount + mvarFixedColumnCount + i, sum)

                            End If
                            Me.SetOnlyCellStyle(ThisGrid, Me.QueryMeasures(i), j, mvarColumnCount + mvarFixedColumnCount + i, MyStyle, StringFormat)
                        End If

                    ElseIf TipOperacije = "AVG" Then

                        If found Then
                            If Me.QueryMeasures(i).IsNumeric AndAlso TieTotal Then
                                If mycount > 0 Then
                                    ' Divides by mycount, which includes null cells of the
                                    ' measure.
                                    sum = sum / mycount
                                    ThisGrid.Item(j, mvarColumnCount + mvarFixedColumnCount + i) = sum
                                    ThisGrid.SetUserData(j, mvarColumnCount + mvarFixedColumnCount + i, sum)
                                End If
                            End If
                            Me.SetOnlyCellStyle(ThisGrid, Me.QueryMeasures(i), j, mvarColumnCount + mvarFixedColumnCount + i, MyStyle, StringFormat)
                        End If

                    ElseIf TipOperacije = "PSER" Then

                        If found Then
                            If Me.QueryMeasures(i).IsNumeric AndAlso TieTotal Then
                                ' The percentage is the row's sum over the measure's overall or
                                ' filtered total, e.g. 25 / 100 = 0.25, shown as 25.00%. A zero
                                ' denominator leaves the cell unwritten.
                                result = NovaSuma(Me.QueryMeasures(i))
                                If result <> 0 Then
                                    ThisGrid.Item(j, mvarColumnCount + mvarFixedColumnCount + i) = sum / result
                                    ThisGrid.SetUserData(j, mvarColumnCount + mvarFixedColumnCount + i, sum / result)
                                End If
                            End If
                            ' Styles the cell as a percent whenever the measure appeared in the
                            ' row, even if no value was written.
                            Me.SetPercentageCellStyle(ThisGrid, Me.QueryMeasures(i), j, mvarColumnCount + mvarFixedColumnCount + i, MyStyle, StringFormat)
                        End If

                    End If

                Next j
            Next i
        Catch ex As Exception
            MessageBox.Show("Measure In COLs data right Static", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Writes each measure's data cells without building any totals, and ignores TipOperacije.
    ''' Non-null numeric values are written as is and null numeric cells are cleared. Unlike
    ''' MeasuresInCOLSdataRight, a grand total of 0 does not blank the cells.
    ''' </summary>
    Private Sub MeasuresInCOLSMain(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")
        Dim i, j, k As Integer
        Dim found As Boolean
        Dim result As Double
        Dim mycount As Integer = 0
        Dim NumericFormat As Boolean = False
        Dim sum As Double = 0.0

        Try
            For i = 0 To Me.QueryMeasures.Count - 1
                k = mvarFixedRowCount
                NumericFormat = QueryMeasures(i).IsNumeric
                For j = mvarFixedRowCount To ThisGrid.Rows.Count - mvarSumRowCount - 1
                    If Not ThisGrid.Rows.Item(j).Visible Then Continue For
                    Dim MyMeasure As QueryMeasure
                    sum = 0
                    found = False
                    mycount = 0
                    Dim TieTotal As Boolean = False
                    For k = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1
                        Dim ThisTableCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = Nothing
                        MyMeasure = Nothing

                        ' Same exact-type check as elsewhere: only QueryStaticReportCell user data
                        ' marks a data cell.
                        If (Not ThisGrid.GetUserData(j, k) Is Nothing) AndAlso ThisGrid.GetUserData(j, k).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then ThisTableCell = ThisGrid.GetUserData(j, k)
                        If Not ThisTableCell Is Nothing Then
                            MyMeasure = GetFastQueryMeasure(ThisGrid, j, k)
                        End If

                        If Not MyMeasure Is Nothing AndAlso MyMeasure.MeasureName.Equals(QueryMeasures(i).MeasureName) = True Then
                            found = True
                            mycount += 1


                            If MyMeasure.IsNumeric Then 'you have numeric measures
                                If ThisTableCell.CellIsNull = False Then
                                    found = True
                                    TieTotal = True
                                    ' First case (SUM)
                                    result = ThisTableCell.CellValue
                                    ThisGrid.Item(j, k) = result
                                Else
                                    ' A null numeric cell is cleared rather than shown as 0.
                                    ThisGrid.Item(j, k) = Nothing
                                End If
                            Else
                                ' If nonnumeric
                                MyCellIfNotValue(ThisGrid, j, k, ThisTableCell, Me.QueryMeasures(i))
                            End If

                            ' Each matched cell gets the measure's "My_Style_" style.
                            GetAndSetCellStyle(ThisGrid, Me.QueryMeasures(i), j, k, "My_Style_")
                        End If
                    Next k
                Next j
            Next i
        Catch ex As Exception
            MessageBox.Show("Measure In COLs data right Static", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Gets or creates the style named StyleString plus the measure name, basing a new one on
    ''' cStyle. It then sets a percent format for numeric measures and no format for others. Because
    ''' the named style is shared, the format change also applies to every cell already using it.
    ''' </summary>
    Private Sub SetPercentageCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As CellStyle, Optional ByVal StyleString As String = "This_My_Style_")
        Try
            If Not ThisGrid.Styles(StyleString & ThisQM.MeasureName) Is Nothing Then
                cStyle = ThisGrid.Styles.Item(StyleString & ThisQM.MeasureName)
            Else
                cStyle = ThisGrid.Styles.Add(StyleString & ThisQM.MeasureName, cStyle)
            End If
            If ThisQM.IsNumeric Then
                cStyle.Format = "0.00%"
            Else
                cStyle.Format = ""
            End If
            ThisGrid.SetCellStyle(Row, Column, cStyle)
            ' Grows the row to fit the style's font plus RowHeightConstant, and never shrinks it.
            If (cStyle.Font.Height + RowHeightConstant) > ThisGrid.Rows(Row).Height Then
                ThisGrid.Rows(Row).Height = cStyle.Font.Height + RowHeightConstant
            End If
        Catch ex As Exception
            ' Errors are reported through ErrorMessage instead of a message box.
            ErrorMessage("SetPercentageCellStyle", ex.Message, " ")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a cell for the non-numeric path. A non-numeric measure shows its value, or an empty
    ''' string when the cell is null.
    ''' </summary>
    Private Sub MyCellIfNotValue(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Row As Integer, ByVal Column As Integer, ByVal ThisTableCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell, ByVal ThisQM As QueryMeasure)
        If ThisQM.IsNumeric = False Then

            If ThisTableCell.CellIsNull = False Then
                ThisGrid.Item(Row, Column) = ThisTableCell.CellValue
            Else
                ThisGrid.Item(Row, Column) = ""
            End If

        Else

            ' For a numeric measure, a non-null cell is blanked and a null cell is left untouched.
            If ThisTableCell.CellIsNull = False Then ThisGrid.Item(Row, Column) = ""

        End If

    End Sub
    ''' <summary>
    ''' For each measure and each data column, adds up the visible data rows and writes the result
    ''' into the total row that follows the data rows. Each data column is assumed to hold one
    ''' measure: scanning a column stops at the first cell of a different measure. Exceptions go to
    ''' ErrorMessage and stop the remaining work.
    ''' </summary>
    Private Sub MeasuresInCOLSdataBottom(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")

        Dim NumericFormat As Boolean = False

        Dim i, j, k As Integer
        Dim found As Boolean
        Dim sum As Double
        Dim StartValue As Double = 0.0
        Dim result As Double
        Dim mycount As Integer = 0

        Try
            For i = 0 To Me.QueryMeasures.Count - 1
                k = mvarFixedRowCount
                Dim MyMeasure As QueryMeasure = Nothing
                NumericFormat = QueryMeasures(i).IsNumeric
                For j = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1
                    sum = 0
                    found = False
                    mycount = 0
                    For k = mvarFixedRowCount To ThisGrid.Rows.Count - mvarSumRowCount - 1
                        If Not ThisGrid.Rows.Item(k).Visible Then Continue For
                        Dim ThisTableCell As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = Nothing
                        MyMeasure = Nothing

                        If (Not ThisGrid.GetUserData(k, j) Is Nothing) AndAlso ThisGrid.GetUserData(k, j).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then ThisTableCell = ThisGrid.GetUserData(k, j)
                        ' Only non-null QueryStaticReportCell cells are resolved to a measure.
                        ' Empty, null or foreign cells fall through to the Else branch.
                        If (Not ThisTableCell Is Nothing) AndAlso ThisTableCell.CellIsNull = False Then MyMeasure = GetFastQueryMeasure(ThisGrid, k, j)

                        If Not MyMeasure Is Nothing Then

                            If MyMeasure.MeasureName.Equals(QueryMeasures(i).MeasureName) = True Then
                                found = True
                                mycount += 1

                                ' Numeric measures whose grand total is 0 are counted but add
                                ' nothing to the sum.
                                If MyMeasure.IsNumeric AndAlso ThisTableCell.CellIsNull = False AndAlso QueryMeasures(i).MeasureTotalSum <> 0 Then
                                    ' First case (SUM)
                                    result = ThisTableCell.CellValue - StartValue
                                    sum = sum + result
                                End If
                            Else
                                ' A cell of another measure ends the scan of this column. Rows
                                ' below it are not visited for measure i.
                                Exit For
                            End If

                        Else
                            ' Cells without a measure are still counted, so AVG divides by every
                            ' visible row scanned, e.g. 4, an empty cell and 8 give 12 / 3 = 4.
                            mycount += 1

                        End If

                    Next k

                    ' Columns holding no cell of measure i get neither a total nor a style, so
                    ' each column is styled only by the measure it holds.
                    If found Then

                        ' ******************************** update total column
                        If TipOperacije = "SUM" Then
                            ' The total row sits right after the data rows, at index mvarRowCount
                            ' + mvarFixedRowCount.
                            If NumericFormat Then ThisGrid.Item(mvarRowCount + mvarFixedRowCount, j) = sum
                            Me.SetOnlyCellStyle(ThisGrid, QueryMeasures(i), mvarRowCount + mvarFixedRowCount, j, MyStyle, StringFormat)
                        End If
                        If TipOperacije = "AVG" Then
                            If Me.QueryMeasures(i).IsNumeric Then
                                If mycount > 0 Then
                                    sum = sum / mycount
                                    ThisGrid.Item(mvarRowCount + mvarFixedRowCount, j) = sum
                                End If
                            End If
                            Me.SetOnlyCellStyle(ThisGrid, QueryMeasures(i), mvarRowCount + mvarFixedRowCount, j, MyStyle, StringFormat)
                        End If
                        If TipOperacije = "PSER" Then
                            If Me.QueryMeasures(i).IsNumeric Then
                                ' A column's PSER total is its own sum over itself, so it is
                                ' always 1, shown as 100.00%.
                                ThisGrid.Item(mvarRowCount + mvarFixedRowCount, j) = 1
                                ' MyStyle is changed in place, so the percent format stays on it
                                ' for later columns and measures in this call and for the caller.
                                MyStyle.Format = "0.00%"
                            End If
                            ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount, j, MyStyle)
                            If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(mvarRowCount + mvarFixedRowCount).Height Then
                                ThisGrid.Rows.Item(mvarRowCount + mvarFixedRowCount).Height = MyStyle.Font.Height + RowHeightConstant
                            End If
                        End If

                    End If

                Next j
            Next i
        Catch ex As Exception
            ErrorMessage("MeasureInColumnsDataBottom", ex.Message, "Axis - 0")
        End Try
    End Sub


    ''' <summary>
    ''' Cell merging is turned on, in Free mode, only when both bMergeColumns and bMergeRows are
    ''' set. Any other combination turns merging off.
    ''' </summary>
    Private Sub AllowMerge(ByRef myGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
        If Not bMergeColumns AndAlso Not bMergeRows Then
            myGridControl.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.None
        ElseIf Not bMergeColumns AndAlso bMergeRows Then
            myGridControl.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.None
        ElseIf bMergeColumns AndAlso Not bMergeRows Then
            myGridControl.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.None
        Else
            myGridControl.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
        End If
    End Sub
#Region "Filtering Propetries"

    ''' <summary>
    ''' Maps an aggregate index from 0 to 6 to a function template with a {0} placeholder, e.g. 1
    ''' and "x" filled in with String.Format give "AVG(x)". Any other index matches no case and
    ''' returns Nothing.
    ''' </summary>
    Private Function GetFunctionNameFromIndex(ByVal Index As Integer) As String

        Dim ReturnFunctionName As String

        Select Case Index
            Case 0
                ReturnFunctionName = "SUM({0})"
            Case 1
                ReturnFunctionName = "AVG({0})"
            Case 2
                ReturnFunctionName = "COUNT({0})"
            Case 3
                ReturnFunctionName = "MIN({0})"
            Case 4
                ReturnFunctionName = "MAX({0})"
            Case 5
                ReturnFunctionName = "FIRST({0})"
            Case 6
                ReturnFunctionName = "LAST({0})"

        End Select
        Return ReturnFunctionName
    End Function

#End Region

End Class
End Namespace
