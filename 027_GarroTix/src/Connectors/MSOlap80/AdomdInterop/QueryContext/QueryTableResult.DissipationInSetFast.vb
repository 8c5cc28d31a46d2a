' Turns a query result grid into a deviation view, where each data cell of a measure shows its
' value minus that measure's average and extra sum cells collect those deviations. The method
' first sizes the grid with extra sum rows or columns, laid out by whether measures lie on the
' column or the row axis. It then builds headers and styles through helpers of the partial class.
' The Cell objects kept as user data in the grid cells are left in place while the displayed data
' is overwritten, so later passes can read either the raw values or the deviations already
' written. Redrawing is switched off while the grid is filled and switched back on at the end.
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Statics
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.OlapQuery
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.OlapSolution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Enums
Imports Microsoft.AnalysisServices.AdomdClient


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

#Region "Dissipation || No Total || No Members in Axis ||| --- Ομάδα"

    ''' <summary>
    ''' Fills MyGridControl in place and relies on the row, column and fixed counts already held in
    ''' the class fields. A grid cell takes part only when its user data is a Cell.
    ''' MyImageList16Olap is not read here.
    ''' </summary>
    Friend Sub ShowDissipationInSetDataFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As System.Windows.Forms.ImageList = Nothing)

        ' bSub styles the bottom sum cells, bMySumR the right sum cells and bMySumRB the corner
        ' where both meet; bMySum and bOnoma style the extra column and row headers.
        Dim bMySum, bMySumR, bMySumRB, bOnoma, bSub As CellStyle
        ' Recomputed for each measure in every pass; it stays 0 for non-numeric measures and for
        ' measures without true cells, so their values are shown unshifted.
        Dim measureAverage As Double = 0
        ' Holds the first data row for each pass and is reset per measure to mvarFixedRowCount.
        Dim auxMesageOnce As Integer
        Dim measureCount As Integer

        ' Shared by all passes; after an inner scan it holds the measure of the last cell looked
        ' at, which in the rows case is what gets passed to MeasuresInROWRightColumn.
        Dim qm As QueryMeasure = Nothing

        'CHECK IF THERE ARE COLUMNS
        If mvarColumnAxis Is Nothing Then Exit Sub

        'Input necessary sums and styles
        mvarSumRowCount = 0
        ' Both counts are reset, so an axis position other than Columns or Rows leaves the grid
        ' without extra sum rows or columns.
        mvarSumColumnCount = 0

        If mvarColumnAxis Is Nothing Then Exit Sub
        ' Measures on columns give one bottom sum row and one right sum column per measure;
        ' measures on rows give the reverse. For example, three measures on columns add one row
        ' and three columns.
        Select Case MeasuresAxisPosition
            Case MeasuresAxisPositions.Columns
                mvarSumRowCount = 1
                mvarSumColumnCount = Me.QueryMeasures.Count
            Case MeasuresAxisPositions.Rows
                mvarSumRowCount = Me.QueryMeasures.Count
                mvarSumColumnCount = 1
        End Select

        'ReDim grid
        With MyGridControl
            ' Sum columns start at mvarColumnCount + mvarFixedColumnCount and sum rows start at
            ' mvarRowCount + mvarFixedRowCount; the sum indices used below stay inside these
            ' counts.
            .Cols.Count = Me.mvarColumnCount + Me.mvarFixedColumnCount + Me.mvarSumColumnCount
            .Rows.Count = Me.mvarRowCount + Me.mvarFixedRowCount + Me.mvarSumRowCount
        End With

        bSub = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
        bMySumR = StyleRight(MyGridControl, "QuerySumsRightStyle")
        bMySumRB = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")
        bMySum = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
        bOnoma = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

        ' From here we start the creation of Grid
        Select Case MeasuresAxisPosition
            Case MeasuresAxisPositions.Columns

                Try
                    With MyGridControl
                        ' Redraw stays off until the end of the method, where it is restored after
                        ' either branch, even when an error was caught and reported.
                        .Redraw = False
                        'Allow merge
                        AllowMerge(MyGridControl)
                        'Filter Informations
                        SetPartialViewFilterFormatedView(MyGridControl, "")
                        'Measures in  Colms Corner
                        MeasuresInCOLSsetFixedCols(MyGridControl, bOnoma, Global.GarroTix.My.Resources.CubePlayerLocalization.Z0012_DISSIPATION)
                        'Measures in  Colms Colms
                        MeasuresInCOLSsetFixedRows(MyGridControl, bMySum)
                        'From pivot column we get new sums
                        CalculateNewSums(MyGridControl)

                        'No total 
                        'No members in Axis
                        'Betwen every column find deflection
                        For h As Integer = 0 To Me.QueryMeasures.Count - 1
                            ' Row pass for measure h: each visible data row is scanned across all
                            ' data columns, each matching cell is rewritten as its deviation, and
                            ' the row's deviations are summed into that measure's own right sum
                            ' column.
                            auxMesageOnce = mvarFixedRowCount

                            measureAverage = 0
                            If Me.QueryMeasures(h).IsNumeric AndAlso Me.QueryMeasures(h).MeasureTrueCellCount <> 0 Then
                                measureAverage = Me.QueryMeasures(h).FilteredAverage
                            End If

                            ' Stops before the sum row, so no total is read back as data.
                            For xas As Integer = auxMesageOnce To .Rows.Count - mvarSumRowCount - 1

                                'Without empty colms rows
                                If Not .Rows(xas).Visible Then
                                    ' Hidden rows are skipped, so they add nothing to the row
                                    ' totals.
                                    Continue For
                                End If
                                Dim qc As Cell
                                Dim MesValue, MesValue2 As Double
                                MesValue2 = 0

                                ' Marks whether this row holds at least one readable cell of
                                ' measure h; only then is a numeric total written.
                                Dim areHere As Boolean = False

                                For xas1 As Integer = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1

                                    qc = Nothing
                                    qm = Nothing
                                    ' Only user data of type Cell takes part, so headers, empty
                                    ' cells and stored totals are passed over.
                                    If (.GetUserData(xas, xas1) IsNot Nothing) AndAlso (.GetUserData(xas, xas1)).GetType Is GetType(Cell) Then
                                        qc = .GetUserData(xas, xas1)
                                    End If

                                    If qc IsNot Nothing Then
                                        ' GetFastQueryMeasure resolves the measure of the cell at
                                        ' this position; cells of other measures are left for
                                        ' their own pass of h.
                                        qm = GetFastQueryMeasure(MyGridControl, xas, xas1)
                                    End If

                                    If qm IsNot Nothing AndAlso (qm.MeasureName.Equals(Me.QueryMeasures(h).MeasureName)) Then

                                        ' Value is read once on its own. If that read throws, the
                                        ' GoTo skips writing a value and setting areHere, but the
                                        ' cell still gets the measure style.
                                        Try
                                            If Not qc.Value Is Nothing Then
                                            End If
                                        Catch ex As Exception
                                            GoTo NotValidValue
                                        End Try

                                        areHere = True

                                        If qm.IsNumeric Then
                                            If qc.Value Is Nothing Then
                                                ' An empty numeric cell counts as zero, so its
                                                ' deviation is minus the average. For example, an
                                                ' average of 10 with values 12, empty and 7 gives 2,
                                                ' -10 and -3, and a row total of -11.
                                                MesValue = -measureAverage
                                            Else
                                                MesValue = CDbl(qc.Value) - measureAverage
                                            End If
                                            MesValue2 += MesValue
                                            ' Only the displayed data changes; the Cell in user
                                            ' data keeps the raw value, which the bottom pass
                                            ' reads again.
                                            .SetData(xas, xas1, MesValue)
                                            ' The format is set on the whole column, so the last
                                            ' numeric cell of measure h found in a column decides
                                            ' that column's format.
                                            .Cols(xas1).Format = Me.QueryMeasures(h).FormatString
                                        Else
                                            ' Non-numeric values are shown as they are and add
                                            ' nothing to the row total.
                                            .SetData(xas, xas1, qc.Value)
                                        End If
NotValidValue:
                                        GetAndSetCellStyle(MyGridControl, (Me.QueryMeasures(h)), xas, xas1, "My_Style_")
                                    End If
                                Next

                                If areHere Then

                                    'And Set Total Cell
                                    If Me.QueryMeasures(h).IsNumeric Then
                                        ' Index mvarColumnCount + mvarFixedColumnCount + h is the
                                        ' h-th sum column, one per measure, as mvarSumColumnCount
                                        ' set. The total is also stored as user data, and since it
                                        ' is not a Cell, later scans pass over it.
                                        .SetData(xas, mvarColumnCount + mvarFixedColumnCount + h, MesValue2)
                                        .SetUserData(xas, mvarColumnCount + mvarFixedColumnCount + h, MesValue2)
                                    End If
                                    ' The sum cell gets the same style whether or not the row held
                                    ' the measure, so the sum column looks uniform.
                                    SetOnlyCellStyle(MyGridControl, QueryMeasures(h), xas, mvarColumnCount + mvarFixedColumnCount + h, bMySumR, "This_Diss_Style_")
                                Else
                                    SetOnlyCellStyle(MyGridControl, QueryMeasures(h), xas, mvarColumnCount + mvarFixedColumnCount + h, bMySumR, "This_Diss_Style_")
                                End If

                            Next
                        Next

                        'bottom rows
                        'Betwen every column find deflection (bottom)
                        For summeasure As Integer = 0 To Me.QueryMeasures.Count - 1
                            ' Bottom pass: for each measure, every data column is summed down its
                            ' visible rows into the single bottom sum row, from the raw values in
                            ' user data rather than the deviations just displayed.
                            Dim MesValue As Double
                            Dim MesValue2 As Double
                            Dim exeval As CellStyle
                            auxMesageOnce = mvarFixedRowCount

                            qm = Nothing
                            measureAverage = 0
                            If Me.QueryMeasures(summeasure).IsNumeric AndAlso Me.QueryMeasures(summeasure).MeasureTrueCellCount <> 0 Then
                                measureAverage = Me.QueryMeasures(summeasure).FilteredAverage
                            End If

                            For xas1 As Integer = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1

                                Dim qc As Cell
                                MesValue2 = 0
                                Dim flag As Boolean = False

                                ' Scans the same data rows as the row pass, stopping before the
                                ' bottom sum row.
                                For xas As Integer = auxMesageOnce To .Rows.Count - mvarSumRowCount - 1

                                    'Without empty colms rows
                                    If Not .Rows(xas).Visible Then
                                        Continue For
                                    End If

                                    qc = Nothing
                                    qm = Nothing
                                    If (.GetUserData(xas, xas1) IsNot Nothing) AndAlso (.GetUserData(xas, xas1)).GetType Is GetType(Cell) Then
                                        qc = .GetUserData(xas, xas1)
                                    End If

                                    If qc IsNot Nothing Then
                                        qm = GetFastQueryMeasure(MyGridControl, xas, xas1)
                                    End If

                                    If qm IsNot Nothing Then
                                        'qm is the Querymeasure of the CellValue
                                        If qm.MeasureName.Equals(Me.QueryMeasures(summeasure).MeasureName) Then
                                            Try
                                                If Not qc.Value Is Nothing Then
                                                End If
                                            Catch ex As Exception
                                                ' The label sits at the end of the row loop body, so
                                                ' a cell whose Value throws is skipped without
                                                ' setting flag.
                                                GoTo NotValidHuge
                                            End Try

                                            flag = True

                                            ' An empty cell counts as minus the average here even
                                            ' for a non-numeric measure, where the average is 0,
                                            ' while a non-empty non-numeric value adds nothing.
                                            If qc.Value Is Nothing Then
                                                MesValue = -measureAverage
                                                MesValue2 += MesValue
                                            Else
                                                If qm.IsNumeric Then
                                                    MesValue = CDbl(qc.Value) - measureAverage
                                                    MesValue2 += MesValue
                                                End If
                                            End If

                                        Else
                                            ' The first cell that belongs to another measure ends
                                            ' the scan of this column, so cells below it are not
                                            ' counted for the current measure.
                                            Exit For
                                        End If

                                    End If

NotValidHuge:
                                Next

                                If flag Then
                                    'And Set Total Cell
                                    If Me.QueryMeasures(summeasure).IsNumeric Then
                                        ' The bottom sum row is at mvarRowCount +
                                        ' mvarFixedRowCount, the single row added when measures
                                        ' lie on columns.
                                        .SetData(mvarRowCount + mvarFixedRowCount, xas1, MesValue2)
                                    End If
                                    ' The style is applied once any matching cell was found, even
                                    ' when no numeric total was written.
                                    exeval = ReturnCellStyle(MyGridControl, Me.QueryMeasures(summeasure), mvarRowCount + mvarFixedRowCount, xas1, bSub, "This_diss_data_Bit_SBot_")
                                    .SetCellStyle(mvarRowCount + mvarFixedRowCount, xas1, exeval)

                                    ' The bottom row only grows, never shrinks, to fit the tallest
                                    ' font used in it plus RowHeightConstant.
                                    If exeval.Font.Height + RowHeightConstant > .Rows(mvarRowCount + mvarFixedRowCount).Height Then
                                        .Rows(mvarRowCount + mvarFixedRowCount).Height = exeval.Font.Height + RowHeightConstant
                                    End If
                                End If

                            Next
                        Next

                        'Add right corner
                        MeasuresInCOLS_NOTHING_Right_corner(MyGridControl, bMySumRB, "None", "SUM")
                        ' This branch turns grid filters on; the rows branch turns them off.
                        SetFiltersOnGridOn(MyGridControl)
                        RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0, 0, "")

                    End With 'MyGridControl
                Catch ex As Exception
                    'Error
                    ErrorMessage("Dissipation - Fast View", ex.Message, "Axis 0")
                End Try

            ' Measures lie on rows here, so each measure gets its own bottom sum row and a single
            ' right sum column holds all row totals.
            Case MeasuresAxisPositions.Rows

                Try
                    With MyGridControl

                        .Redraw = False

                        'Allow merge
                        AllowMerge(MyGridControl)

                        'Measures in  Rows Colms Corner 
                        ' And also set Fixed cols
                        MeasuresInROWSsetFixedRows(MyGridControl, bMySum, Global.GarroTix.My.Resources.CubePlayerLocalization.Z0012_DISSIPATION)

                        'Measures in  Rows Colms 
                        'And also set Fixed Rows
                        MeasuresInROWSsetFIXEDCols(MyGridControl, bOnoma)

                        ' Errors inside this block are reported here so that SetFiltersOnGridOff
                        ' still runs.
                        Try
                            'No total 
                            'No members in Axis
                            For h As Integer = 0 To Me.QueryMeasures.Count - 1

                                ' Here the average is MeasureTotalSum divided by
                                ' MeasureTrueCellCount rather than FilteredAverage, and the count
                                ' check keeps a zero divisor out. For example, a total of 50 over
                                ' 5 true cells gives an average of 10.
                                measureAverage = 0
                                If Me.QueryMeasures(h).IsNumeric AndAlso Me.QueryMeasures(h).MeasureTrueCellCount <> 0 Then
                                    measureAverage = (Me.QueryMeasures(h).MeasureTotalSum) / Me.QueryMeasures(h).MeasureTrueCellCount
                                End If
                                auxMesageOnce = mvarFixedRowCount

                                ' Column pass first: in each data column, cells of measure h are
                                ' rewritten as deviations and summed for that measure's bottom
                                ' row. No visibility check is made, so hidden rows are included.
                                For asd As Integer = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1

                                    Dim qc As Cell
                                    Dim MesValue, MesValue2 As Double
                                    MesValue2 = 0
                                    Dim flag As Boolean = False

                                    For xas As Integer = auxMesageOnce To .Rows.Count - mvarSumRowCount - 1

                                        qc = Nothing
                                        qm = Nothing
                                        If (.GetUserData(xas, asd) IsNot Nothing) AndAlso (.GetUserData(xas, asd)).GetType Is GetType(Cell) Then
                                            qc = .GetUserData(xas, asd)
                                        End If

                                        If qc IsNot Nothing Then
                                            qm = GetFastQueryMeasure(MyGridControl, xas, asd)
                                        End If

                                        If qm IsNot Nothing AndAlso qm.MeasureName.Equals(Me.QueryMeasures(h).MeasureName) Then
                                            ' Unlike the columns case, flag is set before Value is
                                            ' read, so a cell whose Value throws still marks the
                                            ' column as holding the measure.
                                            flag = True

                                            Try
                                                If Not qc.Value Is Nothing Then
                                                End If
                                            Catch ex As Exception
                                                GoTo NotValid
                                            End Try

                                            If qm.IsNumeric Then
                                                ' Nothing or an empty string counts as zero and
                                                ' gives minus the average. Any other value must
                                                ' convert with CDbl, or the enclosing Try ends the
                                                ' pass and reports the error.
                                                If Not (qc.Value Is Nothing OrElse String.IsNullOrEmpty(qc.Value)) Then
                                                    If qc.Value Is Nothing Then
                                                        MesValue = -measureAverage
                                                    Else
                                                        MesValue = CDbl(qc.Value) - measureAverage
                                                    End If
                                                    MesValue2 += MesValue
                                                    ' Both numeric branches overwrite the displayed
                                                    ' data, and the second pass reads these deviations
                                                    ' back.
                                                    .SetData(xas, asd, MesValue)
                                                Else
                                                    MesValue = -measureAverage
                                                    MesValue2 += MesValue
                                                    .SetData(xas, asd, MesValue)
                                                End If
                                            Else
                                                ' Empty non-numeric cells keep whatever the grid
                                                ' already showed.
                                                If Not (qc.Value Is Nothing) Then
                                                    .SetData(xas, asd, qc.Value)
                                                End If
                                            End If

NotValid:
                                            'And Set Style
                                            GetAndSetCellStyle(MyGridControl, (Me.QueryMeasures(h)), xas, asd, "My_Style_")
                                        End If

                                    Next

                                    'Find row to set style once
                                    MeasuresInROWBottom(MyGridControl, Nothing, QueryMeasures(h), h, mvarRowCount + mvarFixedRowCount + h, asd, flag, MesValue2, 1, bSub, "This_Bottom_Style_Diss_MyMeasures_M_")

                                Next

                            Next

                            'And second pivot to get needed sum and set data
                            'Find deflection from Average
                            'And set them to cell of the new Total Column 
                            For sumdata As Integer = 0 To Me.QueryMeasures.Count - 1
                                ' Second pass: for each measure and data row, the deviations
                                ' written above are read back and summed into the right sum column
                                ' at mvarColumnCount + mvarFixedColumnCount.
                                Dim flag As Boolean
                                auxMesageOnce = mvarFixedRowCount

                                measureAverage = 0
                                If Me.QueryMeasures(sumdata).IsNumeric AndAlso Me.QueryMeasures(sumdata).MeasureTrueCellCount <> 0 Then
                                    measureAverage = (Me.QueryMeasures(sumdata).MeasureTotalSum) / Me.QueryMeasures(sumdata).MeasureTrueCellCount
                                End If

                                ' Here asd counts rows, not columns as in the first pass, and
                                ' hidden rows are included.
                                For asd As Integer = auxMesageOnce To .Rows.Count - mvarSumRowCount - 1
                                    Dim MesValue, MesValue2 As Double
                                    Dim qc As Cell
                                    MesValue2 = 0
                                    measureCount = 0
                                    flag = False

                                    Dim isAxisWithNoMember As Boolean = False

                                    For xas As Integer = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                        qc = Nothing
                                        qm = Nothing
                                        If (.GetUserData(asd, xas) IsNot Nothing) AndAlso (.GetUserData(asd, xas)).GetType Is GetType(Cell) Then
                                            qc = .GetUserData(asd, xas)
                                        End If
                                        If qc IsNot Nothing Then
                                            qm = GetFastQueryMeasure(MyGridControl, asd, xas)
                                        End If

                                        If qm IsNot Nothing AndAlso qm.MeasureName.Equals(Me.QueryMeasures(sumdata).MeasureName) Then
                                            flag = True

                                            If qm.IsNumeric Then
                                                ' GetData returns the deviation written in the first
                                                ' pass, not the raw Cell value, and an empty display
                                                ' cell adds nothing. For example, deviations of 2
                                                ' and -3 in one row give a right total of -1.
                                                If Not (.GetData(asd, xas) Is Nothing) Then
                                                    MesValue = CDbl(.GetData(asd, xas))
                                                    MesValue2 += MesValue
                                                End If
                                            End If
                                        End If
                                    Next
                                    ' qm is whatever the last column lookup left, which can be
                                    ' Nothing or another measure, while QueryMeasures(sumdata)
                                    ' names the measure being totalled. flag tells the helper
                                    ' whether the row held that measure.
                                    MeasuresInROWRightColumn(MyGridControl, qm, QueryMeasures(sumdata), asd, mvarColumnCount + mvarFixedColumnCount, flag, MesValue2, 1, bMySumR, "This_diss_data_r_")
                                Next
                            Next

                            'Add right corner
                            MeasuresInROWS_NOTHING_Right_corner(MyGridControl, bMySumRB, "None", "SUM")

                        Catch ex As Exception
                            ErrorMessage("Dissipation - Fast View", ex.Message, "Axis 1")
                        End Try

                        'Set Filters
                        SetFiltersOnGridOff(MyGridControl)

                    End With 'MyGridControl
                Catch ex As Exception
                    'Deliver Error
                    ErrorMessage("Dissipation - Fast View", ex.Message, "Axis 1")
                End Try

        End Select

        'grid redraw true 
        MyGridControl.Redraw = True

    End Sub

#End Region

End Class
End Namespace
