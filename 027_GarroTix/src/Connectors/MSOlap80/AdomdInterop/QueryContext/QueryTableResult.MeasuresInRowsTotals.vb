' Computes total and percentage cells for an OLAP result grid, either as a right-hand total column
' or as total rows below the data. Each routine walks the data area between the fixed header
' counts (mvarFixedRowCount, mvarFixedColumnCount) and the trailing sum counts (mvarSumRowCount,
' mvarSumColumnCount). It reads ADOMD cells stored as grid user data and matches each one to a
' QueryMeasure through GetFastQueryMeasure. Values of the measure being processed are added up per
' row or column, then written to the grid or passed to MeasuresInROWRightColumn or
' MeasuresInROWBottom with a count that tells SUM from AVG. Total positions come from mvarRowCount
' and mvarColumnCount, so those fields and the grid's size must already describe the laid-out
' result before any of these run.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid
Imports C1.C1Preview
Imports System.Windows.Forms

Imports System
Imports Microsoft.AnalysisServices.AdomdClient
Imports AdomdClient = Microsoft.AnalysisServices.AdomdClient

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

    ''' <summary>
    ''' For each measure, walks every data row and adds up that measure's cells along the row, then
    ''' hands the sum to MeasuresInROWRightColumn for column mvarColumnCount + mvarFixedColumnCount.
    ''' The count argument is 1 for SUM and the number of matched cells for AVG, so for cells 10, 20
    ''' and 30 the call gets 60 with 1 or with 3. Any other TipOperacije adds up values but makes no
    ''' call.
    ''' </summary>
    Private Sub MeasuresInROWSdataRight(ByRef ThisGrid As C1FlexGrid, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")
        Dim i, j, rwCount, coCount As Integer
        Dim dback As Boolean = False
        Dim tmpCell As AdomdClient.Cell
        Dim tmpDaSePrikaze As Boolean
        Dim prviRelevantniRed As Integer
        Dim tmpMeasure As QueryMeasure

        Dim NovaSuma As Double

        Dim objCellValue, ColumnMeasureSumToSubtract As Double

        Dim RowColNumber As Integer = 0

        Try

            For i = 0 To Me.QueryMeasures.Count - 1

                ' Rows before mvarFixedRowCount are headers and the last mvarSumRowCount rows hold
                ' totals, so j covers data rows only.
                prviRelevantniRed = mvarFixedRowCount
                tmpMeasure = Nothing
                dback = Me.QueryMeasures(i).IsNumeric

                For j = prviRelevantniRed To ThisGrid.Rows.Count - mvarSumRowCount - 1

                    ' Sum, count and the shown flag start again for every row, so each total
                    ' reflects one row only.
                    NovaSuma = 0
                    RowColNumber = 0
                    tmpDaSePrikaze = False

                    For coCount = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1

                        tmpCell = Nothing
                        tmpMeasure = Nothing

                        ' Only user data whose exact type is AdomdClient.Cell is read; any other
                        ' user data, such as numbers written as totals, leaves tmpCell Nothing.
                        If ThisGrid.GetUserData(j, coCount) IsNot Nothing AndAlso ThisGrid.GetUserData(j, coCount).GetType() Is GetType(AdomdClient.Cell) Then
                            tmpCell = ThisGrid.GetUserData(j, coCount)
                        End If

                        If tmpCell IsNot Nothing Then
                            tmpMeasure = GetFastQueryMeasure(ThisGrid, j, coCount)
                        End If


                        ' The empty If is a probe: reading Value throws when tmpCell is Nothing or
                        ' the cell cannot give a value, and the Catch moves on to the next column
                        ' of the same row.
                        Try
                            If tmpCell.Value IsNot Nothing Then

                            End If
                        Catch ex As Exception
                            Continue For
                        End Try

                        If tmpmeasure IsNot Nothing Then
                            ' The first cell whose measure differs ends the scan of this row
                            ' through Exit For, while skipped cells with no measure do not stop
                            ' it.
                            If tmpMeasure.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) Then

                                tmpDaSePrikaze = True
                                RowColNumber = RowColNumber + 1
                                ' RowColNumber has already counted this cell even if nothing is
                                ' added here, so the AVG count includes matched cells with no
                                ' value, or all matched cells when MeasureTotalSum is 0.
                                If tmpMeasure.IsNumeric AndAlso (tmpCell.Value IsNot Nothing) AndAlso (Me.QueryMeasures(i).MeasureTotalSum <> 0) Then
                                    objCellValue = CType(tmpCell.Value, Double) - ColumnMeasureSumToSubtract
                                    NovaSuma += objCellValue
                                End If
                            Else
                                Exit For
                            End If
                        End If
                    Next
                    ' tmpMeasure is whatever the last examined column produced: the differing
                    ' measure after an Exit For, or Nothing if the last cell was skipped.
                    If TipOperacije = "SUM" Then
                        MeasuresInROWRightColumn(ThisGrid, tmpMeasure, Me.QueryMeasures(i), j, Me.mvarColumnCount + Me.mvarFixedColumnCount, tmpDaSePrikaze, NovaSuma, 1, MyStyle, StringFormat)
                    ElseIf TipOperacije = "AVG" Then
                        MeasuresInROWRightColumn(ThisGrid, tmpMeasure, Me.QueryMeasures(i), j, Me.mvarColumnCount + Me.mvarFixedColumnCount, tmpDaSePrikaze, NovaSuma, RowColNumber, MyStyle, StringFormat)
                    End If
                Next
            Next


        Catch ex As Exception
            ' Any error stops all remaining measures and rows and only shows a fixed message box.
            MessageBox.Show("Measures in Rows Sum right", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub
    ''' <summary>
    ''' Works down each data column instead of across rows; here j is the column index and coCount
    ''' the row index. Every matched cell is rewritten in the grid, and each measure gets its own
    ''' total row at mvarRowCount + mvarFixedRowCount + i, so with 2 fixed rows and 12 data rows
    ''' measure 1 totals into row 15.
    ''' </summary>
    Private Sub MeasuresInROWSdataBottom(ByRef ThisGrid As C1FlexGrid, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")

        Dim i, j, rwCount, coCount As Integer
        Dim dback As Boolean = False
        Dim tmpCell As AdomdClient.Cell
        Dim tmpDaSePrikaze As Boolean
        Dim prviRelevantniRed As Integer
        Dim tmpMeasure As QueryMeasure

        Dim NovaSuma As Double

        Dim objCellValue, ColumnMeasureSumToSubtract As Double

        Dim RowColNumber As Integer = 0

        Dim tmpProcenat As Integer

        Try

            For i = 0 To Me.QueryMeasures.Count - 1

                tmpProcenat = i

                prviRelevantniRed = mvarFixedRowCount
                dback = Me.QueryMeasures(i).IsNumeric


                For j = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1

                    NovaSuma = 0
                    tmpDaSePrikaze = False
                    RowColNumber = 0
                    ' There is no Exit For, so every data row of the column is scanned and only
                    ' cells of measure i are taken.
                    For coCount = prviRelevantniRed To ThisGrid.Rows.Count - mvarSumRowCount - 1

                        tmpCell = Nothing
                        tmpMeasure = Nothing

                        If ThisGrid.GetUserData(coCount, j) IsNot Nothing AndAlso ThisGrid.GetUserData(coCount, j).GetType() Is GetType(AdomdClient.Cell) Then
                            tmpCell = ThisGrid.GetUserData(coCount, j)
                        End If

                        If tmpCell IsNot Nothing Then
                            tmpMeasure = GetFastQueryMeasure(ThisGrid, coCount, j)
                        End If

                        If (tmpMeasure IsNot Nothing) AndAlso tmpMeasure.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) Then

                            tmpDaSePrikaze = True
                            RowColNumber = RowColNumber + 1

                            ' tmpMeasure is only set when tmpCell exists, so this Catch handles a
                            ' failing Value read; the cell is still styled before being skipped.
                            Try
                                If tmpCell.Value IsNot Nothing Then
                                End If
                            Catch ex As Exception
                                GetAndSetCellStyle(ThisGrid, Me.QueryMeasures(i), coCount, j, "My_Style_")
                                Continue For
                            End Try

                            ' Numeric matched cells are overwritten with their value as Double, or
                            ' with 0 when empty or when MeasureTotalSum is 0, so the shown data
                            ' changes along with the total; non-numeric cells go to
                            ' MyCellIfNotValue.
                            If tmpMeasure.IsNumeric Then
                                If (tmpCell.Value IsNot Nothing) AndAlso (Me.QueryMeasures(i).MeasureTotalSum <> 0) Then
                                    objCellValue = CType(tmpCell.Value, Double) - ColumnMeasureSumToSubtract
                                    NovaSuma += objCellValue
                                    ThisGrid.Item(coCount, j) = objCellValue
                                Else
                                    ThisGrid.Item(coCount, j) = 0
                                End If

                            Else
                                MyCellIfNotValue(ThisGrid, coCount, j, tmpCell, Me.QueryMeasures(i))
                            End If
                            GetAndSetCellStyle(ThisGrid, Me.QueryMeasures(i), coCount, j, "My_Style_")
                        End If

                    Next
                    ' tmpProcenat always equals i, so both branches pass the same index and differ
                    ' only in the count: 1 for SUM, matched cells for AVG.
                    If TipOperacije = "SUM" Then
                        MeasuresInROWBottom(ThisGrid, Nothing, Me.QueryMeasures(i), tmpProcenat, Me.mvarRowCount + Me.mvarFixedRowCount + i, j, tmpDaSePrikaze, NovaSuma, 1, MyStyle, StringFormat)
                    ElseIf TipOperacije = "AVG" Then
                        MeasuresInROWBottom(ThisGrid, Nothing, Me.QueryMeasures(i), i, Me.mvarRowCount + Me.mvarFixedRowCount + i, j, tmpDaSePrikaze, NovaSuma, RowColNumber, MyStyle, StringFormat)
                    End If


                Next
            Next


        Catch ex As Exception
            MessageBox.Show("MeasureRows Sums Both", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' For each measure and data column, adds up the measure's numeric cells and writes their share
    ''' of MeasureTotalSum into that measure's total row. For cells 25 and 75 with a MeasureTotalSum
    ''' of 400, the total cell gets 100 / 400 = 0.25, shown as 25.00%.
    ''' </summary>
    Private Sub MeasuresInROWS_PercentInSeries_dataBottom(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")

        Dim i, j, rwCount, coCount As Integer
        Dim dback As Boolean = False
        Dim tmpCell As AdomdClient.Cell
        Dim tmpDaSePrikaze As Boolean
        Dim prviRelevantniRed As Integer
        Dim tmpMeasure As QueryMeasure

        Dim NovaSuma As Double

        Dim objCellValue, ColumnMeasureSumToSubtract As Double

        Dim RowColNumber As Integer = 0

        Try

            For i = 0 To Me.QueryMeasures.Count - 1

                prviRelevantniRed = mvarFixedRowCount
                Try
                    For j = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1

                        NovaSuma = 0
                        tmpDaSePrikaze = False
                        RowColNumber = 0
                        For coCount = prviRelevantniRed To ThisGrid.Rows.Count - mvarSumRowCount - 1

                            tmpCell = Nothing
                            tmpMeasure = Nothing

                            If ThisGrid.GetUserData(coCount, j) IsNot Nothing AndAlso ThisGrid.GetUserData(coCount, j).GetType() Is GetType(AdomdClient.Cell) Then
                                tmpCell = ThisGrid.GetUserData(coCount, j)
                            End If

                            If tmpCell IsNot Nothing Then
                                tmpMeasure = GetFastQueryMeasure(ThisGrid, coCount, j)
                            End If

                            If (tmpMeasure IsNot Nothing) AndAlso tmpMeasure.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) Then

                                tmpDaSePrikaze = True
                                RowColNumber = RowColNumber + 1

                                Try
                                    If tmpCell.Value IsNot Nothing Then
                                    End If
                                Catch ex As Exception
                                    Continue For
                                End Try

                                ' Unlike the other routines, adding up here does not depend on
                                ' MeasureTotalSum; that check only guards the division below.
                                If tmpMeasure.IsNumeric AndAlso (tmpCell.Value IsNot Nothing) Then
                                    objCellValue = CType(tmpCell.Value, Double)
                                    NovaSuma += objCellValue
                                End If

                            End If
                        Next
                        ' If no cell in the column matched, nothing is written or styled. If cells
                        ' matched but the measure is not numeric or its total is 0, the cell is
                        ' styled but keeps its previous value.
                        If tmpDaSePrikaze Then
                            If Me.QueryMeasures(i).IsNumeric Then
                                If Me.QueryMeasures(i).MeasureTotalSum <> 0 Then
                                    ThisGrid.Item(Me.mvarRowCount + Me.mvarFixedRowCount + i, j) = NovaSuma / Me.QueryMeasures(i).MeasureTotalSum
                                End If
                            End If
                            ' Format is set on the MyStyle object received from the caller, so
                            ' later users of that same object also get the percent format.
                            MyStyle.Format = "0.00%"
                            ThisGrid.SetCellStyle(Me.mvarRowCount + Me.mvarFixedRowCount + i, j, MyStyle)
                            ' Row heights only grow: with Font.Height 13 and RowHeightConstant 4,
                            ' a row 15 high becomes 17, while a row 20 high stays 20.
                            If (MyStyle.Font.Height + RowHeightConstant) > ThisGrid.Rows(Me.mvarRowCount + Me.mvarFixedRowCount + i).Height Then
                                ThisGrid.Rows(Me.mvarRowCount + Me.mvarFixedRowCount + i).Height = MyStyle.Font.Height + RowHeightConstant
                            End If
                        End If

                    Next
                Catch ex As Exception
                    ' This Catch is per measure, so a failure shows a message and moves on to the
                    ' next measure; the outer Catch stays silent.
                    MessageBox.Show("2")
                End Try

            Next
        Catch ex As exception

        End Try


    End Sub

    ''' <summary>
    ''' Reads no cell values; every data row's right total cell is set to 1 as value and user data
    ''' and formatted as percent, so it shows 100.00%.
    ''' </summary>
    Private Sub MeasuresInROWS_PercentInSeries_dataRight(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")

        Dim rwCount As Integer = 0
        Dim coCount As Integer = 0

        Try
            ' Covers data rows only, skipping header rows and the last mvarSumRowCount total rows.
            For rwCount = mvarFixedRowCount To ThisGrid.Rows.Count - mvarSumRowCount - 1
                ThisGrid.Item(rwCount, mvarColumnCount + mvarFixedColumnCount) = 1
                ThisGrid.SetUserData(rwCount, mvarColumnCount + mvarFixedColumnCount, 1)
                MyStyle.Format = "0.00%"
                ThisGrid.SetCellStyle(rwCount, mvarColumnCount + mvarFixedColumnCount, MyStyle)
                If (MyStyle.Font.Height + RowHeightConstant) > ThisGrid.Rows(rwCount).Height Then
                    ThisGrid.Rows(rwCount).Height = MyStyle.Font.Height + RowHeightConstant
                End If
            Next
        Catch ex As Exception
            ' The first failing row ends the loop, and the error text is passed to ErrorMessage.
            Me.ErrorMessage("MesuresInROws PercentInSet DataRight", ex.Message, "Axis 1")
        End Try

    End Sub

    ''' <summary>
    ''' For each measure and each visible data row, adds up the cells in columns of that measure and
    ''' writes the result into the measure's own total column at mvarColumnCount +
    ''' mvarFixedColumnCount + i. TipOperacije selects a plain sum, an average over matched columns,
    ''' or a share ("PSER") of the value Me.NovaSuma gives for the measure. In PSER mode data cells
    ''' are left untouched. There is no Try here, so exceptions reach the caller.
    ''' </summary>
    Private Sub MeasuresInCOLSdataRight(ByRef ThisGrid As C1FlexGrid, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")
        Dim i, j, rwCount, coCount As Integer
        Dim dback As Boolean
        Dim tmpCell As AdomdClient.Cell
        Dim prviRelevantniRed As Integer
        Dim tmpMeasure As QueryMeasure
        dim objcellsum, objcellperc As Double
        Dim DaLiJeZaprimljenBarJedanNumericBroj As Boolean = False
        Dim DaliImaNecegOsimNumericIPraznih As Integer = 0

        Dim BrojPopunjenihCelijaKolona As Integer = 0

        Dim NovaSuma As Double

        Dim objCellValue, ColumnMeasureSumToSubtract As Double


        Dim DaLiJeProsirenaPrvaCeliaSaPercentima As Boolean = False
        Dim ImaLiNumericBrojeva As Boolean = False
        Dim PopunjenostRedaNumericBrojevima As Boolean = True

        For i = 0 To Me.QueryMeasures.Count - 1

            prviRelevantniRed = mvarFixedRowCount

            dback = Me.QueryMeasures(i).IsNumeric

            For j = prviRelevantniRed To ThisGrid.Rows.Count - mvarSumRowCount - 1


                ' Hidden rows get neither a total nor a style.
                If ThisGrid.Rows(j).Visible = False Then
                Else

                    NovaSuma = 0
                    DaLiJeZaprimljenBarJedanNumericBroj = False
                    DaLiJeProsirenaPrvaCeliaSaPercentima = False
                    BrojPopunjenihCelijaKolona = 0
                    PopunjenostRedaNumericBrojevima = True

                    For coCount = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1

                        ' A column's measure is read from row mvarFixedRowCount, the first data
                        ' row, not from row j. Columns without a numeric measure i are skipped
                        ' before any counting.
                        tmpMeasure = GetFastQueryMeasure(ThisGrid, mvarFixedRowCount, coCount)
                        If tmpMeasure Is Nothing OrElse Not tmpMeasure.IsNumeric OrElse Not tmpMeasure.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) Then
                            Continue For
                        End If

                        tmpCell = Nothing
                        tmpMeasure = Nothing

                        If ThisGrid.GetUserData(j, coCount) IsNot Nothing AndAlso ThisGrid.GetUserData(j, coCount).GetType() Is GetType(AdomdClient.Cell) Then
                            tmpCell = ThisGrid.GetUserData(j, coCount)
                        End If
                        ' Both flag and count are set before the probe, so
                        ' BrojPopunjenihCelijaKolona counts every matching column, including empty
                        ' or failing ones: values 10, empty and 20 average to 30 / 3 = 10.
                        DaLiJeZaprimljenBarJedanNumericBroj = True
                        BrojPopunjenihCelijaKolona += 1
                        Try
                            If tmpCell.Value IsNot Nothing Then
                            End If
                        Catch ex As Exception
                            ' Outside PSER, a cell whose value cannot be read is cleared and
                            ' restyled before moving on.
                            If Not (TipOperacije = "PSER") Then
                                ThisGrid.Item(j, coCount) = Nothing
                                GetAndSetCellStyle(ThisGrid, Me.QueryMeasures(i), j, coCount, "My_Style_")
                            End If
                            Continue For
                        End Try
                        ' A non-numeric value ends the row scan and clears
                        ' PopunjenostRedaNumericBrojevima, which blocks this row's total; later
                        ' columns of the row keep their old contents.
                        If (tmpCell.Value IsNot Nothing) AndAlso Not (IsNumeric(tmpCell.Value)) Then
                            PopunjenostRedaNumericBrojevima = False
                            DaLiJeZaprimljenBarJedanNumericBroj = True
                            Exit For
                        Else
                            ' DaLiJeProsirenaPrvaCeliaSaPercentima records that at least one value
                            ' was added; it stays False when all values are empty or
                            ' MeasureTotalSum is 0, and then no total is written.
                            If (tmpCell.Value IsNot Nothing) AndAlso (Me.QueryMeasures(i).MeasureTotalSum <> 0) Then
                                DaLiJeProsirenaPrvaCeliaSaPercentima = True
                                objCellValue = CType(tmpCell.Value, Double) - ColumnMeasureSumToSubtract

                                NovaSuma += objCellValue

                                If Not (TipOperacije = "PSER") Then
                                    ThisGrid.Item(j, coCount) = objCellValue
                                End If
                            Else
                                If Not (TipOperacije = "PSER") Then
                                    ThisGrid.Item(j, coCount) = Nothing
                                End If
                            End If

                            If Not (TipOperacije = "PSER") Then
                                GetAndSetCellStyle(ThisGrid, Me.QueryMeasures(i), j, coCount, "My_Style_")
                            End If
                        End If
                    Next
                    ' A total is written only when at least one column matched, the measure is
                    ' numeric, no value was non-numeric, and at least one value was added. The
                    ' style is applied in every case.
                    If TipOperacije = "SUM" Then
                        If DaLiJeZaprimljenBarJedanNumericBroj Then
                            If (dback AndAlso PopunjenostRedaNumericBrojevima AndAlso DaLiJeProsirenaPrvaCeliaSaPercentima) Then
                                ThisGrid.Item(j, Me.mvarColumnCount + Me.mvarFixedColumnCount + i) = NovaSuma
                                ThisGrid.SetUserData(j, Me.mvarColumnCount + Me.mvarFixedColumnCount + i, NovaSuma)
                            End If
                        End If
                        SetOnlyCellStyle(ThisGrid, Me.QueryMeasures(i), j, Me.mvarColumnCount + Me.mvarFixedColumnCount + i, MyStyle, StringFormat)

                    ElseIf TipOperacije = "AVG" Then
                        If DaLiJeZaprimljenBarJedanNumericBroj Then
                            If (Me.QueryMeasures(i).IsNumeric AndAlso PopunjenostRedaNumericBrojevima AndAlso DaLiJeProsirenaPrvaCeliaSaPercentima) Then


                                ' The count includes empty matched columns, as noted above, so the
                                ' average is taken over matched columns rather than over filled
                                ' values.
                                If BrojPopunjenihCelijaKolona > 0 Then
                                    NovaSuma = NovaSuma / BrojPopunjenihCelijaKolona
                                    ThisGrid.Item(j, Me.mvarColumnCount + Me.mvarFixedColumnCount + i) = NovaSuma
                                    ThisGrid.SetUserData(j, Me.mvarColumnCount + Me.mvarFixedColumnCount + i, NovaSuma)
                                End If
                            End If
                        End If
                        SetOnlyCellStyle(ThisGrid, Me.QueryMeasures(i), j, Me.mvarColumnCount + Me.mvarFixedColumnCount + i, MyStyle, StringFormat)

                    ElseIf TipOperacije = "PSER" Then
                        If DaLiJeZaprimljenBarJedanNumericBroj Then
                            If (Me.QueryMeasures(i).IsNumeric AndAlso PopunjenostRedaNumericBrojevima AndAlso DaLiJeProsirenaPrvaCeliaSaPercentima) Then
                                ' Me.NovaSuma is a class member called with the measure, separate
                                ' from the local NovaSuma that holds the row sum. A result of 0
                                ' skips the write, so there is no division by zero; a row sum of
                                ' 50 against 200 gives 0.25.
                                objCellSum = Me.NovaSuma(Me.QueryMeasures(i))
                                If Not objCellSum = 0.0 Then
                                    ThisGrid.Item(j, Me.mvarColumnCount + Me.mvarFixedColumnCount + i) = NovaSuma / objCellSum
                                    ThisGrid.SetUserData(j, Me.mvarColumnCount + Me.mvarFixedColumnCount + i, NovaSuma / objCellSum)
                                End If
                            End If
                        End If
                        ' PSER results are styled with SetPercentageCellStyle, while SUM and AVG
                        ' use SetOnlyCellStyle.
                        SetPercentageCellStyle(ThisGrid, Me.QueryMeasures(i), j, Me.mvarColumnCount + Me.mvarFixedColumnCount + i, MyStyle, StringFormat)
                    End If
                End If
            Next
        Next

    End Sub

End Class
End Namespace
