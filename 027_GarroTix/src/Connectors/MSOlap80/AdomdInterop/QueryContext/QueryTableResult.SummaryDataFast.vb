' Appends summary rows and columns to a C1FlexGrid that already holds a query result, using the
' ADOMD cells stored as user data in the data cells. The totals grid is sized from the measure
' axis: with measures on columns it gets one total row and one extra column per measure, and with
' measures on rows it gets one total row per measure and one extra column. Row totals and column
' totals are computed from the stored ADOMD cells. Grand totals are then computed from the
' formatted text those passes wrote, so the passes must keep their order. Styles are looked up by
' name and created only when missing.
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult




    ''' <summary>
    ''' The grid is changed in place: its row and column counts, cell text, user data, styles and
    ''' row heights. The image list is only passed on to ShowSummaryBothDataFast. Data cells are
    ''' expected at rows mvarFixedRowCount to mvarFixedRowCount + mvarRowCount - 1 and columns
    ''' mvarFixedColumnCount to mvarFixedColumnCount + mvarColumnCount - 1, and the summary cells
    ''' are appended after them.
    ''' </summary>
    Private Sub ShowSummaryDataFast(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As System.Windows.Forms.ImageList = Nothing)

        Dim SumBottonStyle As C1.Win.C1FlexGrid.CellStyle, SumExtraColumnHeaderStyle As C1.Win.C1FlexGrid.CellStyle
        Dim SumExtraRowHeaderStyle As C1.Win.C1FlexGrid.CellStyle, SumRightStyle As C1.Win.C1FlexGrid.CellStyle, SumRightBottomStyle As C1.Win.C1FlexGrid.CellStyle
        Dim i As Integer, j As Integer, k As Integer, tempCount As Integer

        Dim rowAux As Boolean

        Dim LoopCount As Integer, MyRowCount As Integer

        Dim MeasureAux As Boolean

        Dim tempQueryMeasure As QueryMeasure, MeasureSum As Double
        Dim tempAdomdCell As Cell, tempValue, CellValue As Object

        ''''''''''''''''''
        ''Para cuando son dos ejes en filas o en columnas
        ''''''''''''''''''
        If Not mvarColumnAxis Is Nothing Then
            ' When a column axis is set, the same grid and image list are handed to
            ' ShowSummaryBothDataFast, and nothing below runs for this call.
            Call ShowSummaryBothDataFast(MyGridControl, MyImageList16Olap)
            Exit Sub
        End If

        Try 'Sin Try -> son demasiadas instrucciones al controlador de eventos

            '''''''''''''''''''''
            '''''Validaciones'''''
            '''''''''''''''''''''
            If mvarColumnAxis Is Nothing Then Exit Sub

            ' Both counts are reset before the Select. A MeasuresAxisPosition other than 0 or 1
            ' leaves them at 0, so the grid gets no extra rows or columns.
            mvarSumRowCount = 0
            mvarSumColumnCount = 0

            If mvarColumnAxis Is Nothing Then Exit Sub

            ' Example: with 3 measures on the column axis (position 0) the grid gets 1 sum row and
            ' 3 sum columns. With the same measures on the row axis (position 1) it gets 3 sum
            ' rows and 1 sum column.
            Select Case Me.MeasuresAxisPosition
                Case 0   'Eje columnas
                    mvarSumRowCount = 1
                    mvarSumColumnCount = Me.QueryMeasures.Count
                Case 1   'Eje de filas
                    mvarSumRowCount = Me.QueryMeasures.Count
                    mvarSumColumnCount = 1
            End Select

            With MyGridControl
                ' Example: 1 fixed column, 5 data columns and 3 sum columns give 9 columns, so the
                ' sum columns sit at indexes 6 to 8, which is mvarColumnCount +
                ' mvarFixedColumnCount + i in the loops below.
                .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
            End With

            ''''''''''''''''''''''''''''
            '''Estilo para los totales'''
            ''''''''''''''''''''''''''''
            If Not MyGridControl.Styles("QuerySumsBottomStyle") Is Nothing Then
                SumBottonStyle = MyGridControl.Styles("QuerySumsBottomStyle")
            Else
                SumBottonStyle = MyGridControl.Styles.Add("QuerySumsBottomStyle")
                With SumBottonStyle
                    .Font = New Font(MyGridControl.Font, FontStyle.Bold)
                    .BackColor = Color.Yellow
                    .ForeColor = Color.Black
                    .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                End With
            End If

            If Not MyGridControl.Styles("QuerySumsRightStyle") Is Nothing Then
                SumRightStyle = MyGridControl.Styles("QuerySumsRightStyle")
            Else
                SumRightStyle = MyGridControl.Styles.Add("QuerySumsRightStyle")
                With SumRightStyle
                    .Font = New Font(MyGridControl.Font, FontStyle.Bold)
                    .BackColor = Color.SteelBlue
                    .ForeColor = Color.White
                    .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                End With
            End If

            If Not MyGridControl.Styles("QuerySumsRightBottomStyle") Is Nothing Then
                SumRightBottomStyle = MyGridControl.Styles("QuerySumsRightBottomStyle")
            Else
                SumRightBottomStyle = MyGridControl.Styles.Add("QuerySumsRightBottomStyle")
                With SumRightBottomStyle
                    .Font = New Font(MyGridControl.Font, FontStyle.Bold)
                    .BackColor = Color.SteelBlue
                    .ForeColor = Color.White
                    .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                End With
            End If

            ' The column header style is created with word wrap and no trimming, because the
            ' captions are written after the columns are auto-sized and must fit the width chosen
            ' for the totals.
            If Not MyGridControl.Styles("TableExtraColumnHeaderStyle") Is Nothing Then
                SumExtraColumnHeaderStyle = MyGridControl.Styles("TableExtraColumnHeaderStyle")
            Else
                SumExtraColumnHeaderStyle = MyGridControl.Styles.Add("TableExtraColumnHeaderStyle")
                With SumExtraColumnHeaderStyle
                    .Font = New Font(MyGridControl.Font, FontStyle.Regular)
                    .BackColor = SystemColors.ControlLight
                    .ForeColor = SystemColors.ControlText
                    .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                    .Trimming = StringTrimming.None
                    .WordWrap = True
                End With
            End If

            If Not MyGridControl.Styles("TableExtraRowHeaderStyle") Is Nothing Then
                SumExtraRowHeaderStyle = MyGridControl.Styles("TableExtraRowHeaderStyle")
            Else
                SumExtraRowHeaderStyle = MyGridControl.Styles.Add("TableExtraRowHeaderStyle")
                With SumExtraRowHeaderStyle
                    .Font = New Font(MyGridControl.Font, FontStyle.Regular)
                    .BackColor = SystemColors.ControlLight
                    .ForeColor = SystemColors.ControlText
                    .TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                End With
            End If



            Select Case Me.MeasuresAxisPosition
                Case 0  'Eje de columnas
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ''''Leyendas de la parte inferior de las nuevas columnas'''
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    With MyGridControl
                        ' Painting is suspended during the bulk writes. It is turned back on at
                        ' the end of this branch, or in the Catch block if a step throws.
                        .Redraw = False

                        'Cabecera de la nueva columna
                        AllowMerge(MyGridControl)
                        ' In this layout the last grid row is the only sum row. It gets the label
                        ' "Sum" in every fixed column, and merging is allowed on it so that equal
                        ' labels can join.
                        MyRowCount = .Rows.Count - 1

                        For i = 0 To mvarFixedColumnCount - 1
                            .Item(MyRowCount, i) = "Sum"
                            .SetCellStyle(MyRowCount, i, SumExtraRowHeaderStyle)
                            ' A row only ever grows: its height is raised to the style's font
                            ' height plus 2 pixels when it is smaller, and never reduced.
                            If SumExtraRowHeaderStyle.Font.Height + 2 > .Rows(MyRowCount).Height Then _
                                .Rows(MyRowCount).Height = SumExtraRowHeaderStyle.Font.Height + 2
                        Next

                        .Rows(MyRowCount).AllowMerging = True

                        ' Row totals. For each measure i and each data row j, the matching numeric
                        ' cells across all data columns are added up, and the sum goes into the
                        ' i-th sum column, both as text and as Double user data.
                        For i = 0 To Me.QueryMeasures.Count - 1
                            MyRowCount = mvarFixedRowCount
                            For j = MyRowCount To .Rows.Count - mvarSumRowCount - 1
                                MeasureSum = 0
                                tempCount = 0
                                rowAux = False
                                MeasureAux = False
                                ' The range stops before the sum columns, so totals already
                                ' written by this method are never summed again.
                                For k = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    tempAdomdCell = Nothing
                                    tempQueryMeasure = Nothing
                                    ' The type comparison is exact: only an ADOMD Cell passes.
                                    ' Other user data, such as the Double totals this method
                                    ' stores, is skipped.
                                    If (Not (.GetUserData(j, k) Is Nothing)) AndAlso _
    ((.GetUserData(j, k)).GetType Is GetType(Cell)) Then tempAdomdCell = .GetUserData(j, k)
                                    If Not tempAdomdCell Is Nothing Then tempQueryMeasure = GetFastQueryMeasure(MyGridControl, j, k)

                                    ' A cell counts only when the measure returned by
                                    ' GetFastQueryMeasure for that grid position has the same
                                    ' MeasureName as measure i and is numeric. A cell with a
                                    ' Nothing value still marks the row as having a match but adds
                                    ' nothing.
                                    If (Not (tempQueryMeasure Is Nothing)) AndAlso tempQueryMeasure.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) AndAlso tempQueryMeasure.IsNumeric Then
                                        tempCount += 1
                                        rowAux = True

                                        If Not tempAdomdCell.Value Is Nothing Then
                                            MeasureSum += CDbl(tempAdomdCell.Value)
                                            If Not tempAdomdCell.FormattedValue Is Nothing Then
                                                ' The flag is reassigned for each counted cell that
                                                ' has a formatted value, so the last such cell in
                                                ' the row decides whether the total is shown as a
                                                ' percentage.
                                                MeasureAux = (tempAdomdCell.FormattedValue.IndexOf("%") <> -1)
                                            End If
                                        End If
                                    End If

                                Next
                                If rowAux Then
                                    If MeasureAux Then
                                        ' Percentage cells hold fractions. For example, 0.125 and
                                        ' 0.25 formatted as 12.5% and 25% sum to 0.375, which
                                        ' becomes 37.5 and is shown as "37.50%". The user data
                                        ' stores 37.5.
                                        MeasureSum *= 100
                                        ' FormatNumber uses 2 decimals, a leading zero, no
                                        ' parentheses for negatives, and digit grouping, so 1234.5
                                        ' is shown as 1,234.50 in a culture that uses those
                                        ' separators.
                                        .Item(j, mvarColumnCount + mvarFixedColumnCount + i) = FormatNumber(MeasureSum, 2, TriState.True, TriState.False, TriState.True) & "%"
                                        .SetUserData(j, mvarColumnCount + mvarFixedColumnCount + i, MeasureSum)
                                    Else
                                        .Item(j, mvarColumnCount + mvarFixedColumnCount + i) = FormatNumber(MeasureSum, 2, TriState.True, TriState.False, TriState.True)
                                        .SetUserData(j, mvarColumnCount + mvarFixedColumnCount + i, MeasureSum)
                                    End If
                                Else
                                    ' A row with no matching cell gets 0.0 as user data. Its text
                                    ' is left as it was.
                                    .SetUserData(j, mvarColumnCount + mvarFixedColumnCount + i, 0.0)
                                End If

                                If SumRightStyle.Font.Height + 2 > .Rows(j).Height Then _
                                    .Rows(j).Height = SumRightStyle.Font.Height + 2

                                ' The sum style is applied to every cell in the sum column,
                                ' whether a total was written or not.
                                .SetCellStyle(j, mvarColumnCount + mvarFixedColumnCount + i, SumRightStyle)
                            Next
                        Next


                        'Los totales por cada columna (medidas)
                        For i = 0 To Me.QueryMeasures.Count - 1
                            MyRowCount = mvarFixedRowCount
                            ' Column totals. For each measure and each data column j, the matching
                            ' cells down all data rows are summed into the single sum row at index
                            ' mvarRowCount + mvarFixedRowCount.
                            For j = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                MeasureSum = 0
                                tempCount = 0
                                rowAux = False
                                MeasureAux = False
                                For k = MyRowCount To .Rows.Count - mvarSumRowCount - 1
                                    tempAdomdCell = Nothing
                                    tempQueryMeasure = Nothing
                                    If (Not (.GetUserData(k, j) Is Nothing)) AndAlso _
    ((.GetUserData(k, j)).GetType Is GetType(Cell)) Then tempAdomdCell = .GetUserData(k, j)
                                    ' Unlike the row pass, the measure is looked up only for cells
                                    ' whose Value is not Nothing, so empty cells never mark the
                                    ' column as having a match.
                                    If (Not tempAdomdCell Is Nothing) AndAlso Not (tempAdomdCell.Value Is Nothing) Then _
                                            tempQueryMeasure = GetFastQueryMeasure(MyGridControl, k, j)

                                    If (Not (tempQueryMeasure Is Nothing)) AndAlso _
                                        tempQueryMeasure.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) AndAlso _
                                        tempQueryMeasure.IsNumeric Then

                                        tempCount += 1
                                        rowAux = True
                                        If Not tempAdomdCell.Value Is Nothing Then
                                            MeasureSum += CDbl(tempAdomdCell.Value)
                                            If Not tempAdomdCell.FormattedValue Is Nothing Then
                                                MeasureAux = (tempAdomdCell.FormattedValue.IndexOf("%") <> -1)
                                            End If
                                        End If

                                    End If

                                Next
                                If rowAux Then
                                    If MeasureAux Then
                                        MeasureSum *= 100
                                        ' Every measure pass writes into the same sum row. A pass
                                        ' with no match in column j leaves the text unchanged, so
                                        ' the last pass that finds matching cells decides the
                                        ' column's total.
                                        .Item(mvarRowCount + mvarFixedRowCount, j) = FormatNumber(MeasureSum, 2, TriState.True, TriState.False, TriState.True) & "%"
                                    Else
                                        .Item(mvarRowCount + mvarFixedRowCount, j) = FormatNumber(MeasureSum, 2, TriState.True, TriState.False, TriState.True)
                                    End If
                                End If

                                If SumBottonStyle.Font.Height + 2 > .Rows(mvarRowCount + mvarFixedRowCount).Height Then _
                                    .Rows(mvarRowCount + mvarFixedRowCount).Height = SumBottonStyle.Font.Height + 2
                                .SetCellStyle(mvarRowCount + mvarFixedRowCount, j, SumBottonStyle)
                            Next
                        Next

                        'El Total General
                        MyRowCount = mvarFixedRowCount
                        ' Grand totals for the sum columns are built from the text the row pass
                        ' wrote into each sum cell, not from the ADOMD cells. That is why this
                        ' loop must run after the row totals.
                        For j = mvarColumnCount + mvarFixedColumnCount To .Cols.Count - 1
                            MeasureSum = 0
                            tempCount = 0
                            rowAux = False
                            MeasureAux = False
                            For k = MyRowCount To .Rows.Count - mvarSumRowCount - 1
                                tempCount += 1

                                tempValue = .Item(k, j)
                                ' An empty cell is read as 0, so it is counted as numeric and adds
                                ' nothing.
                                If tempValue Is Nothing Then tempValue = 0

                                ' Only values that CommonRoutines.IsNumericVariant accepts are
                                ' added. Any other text leaves the sum unchanged.
                                If CommonRoutines.IsNumericVariant(tempValue) Then
                                    rowAux = True
                                    MeasureSum += CDbl(tempValue)
                                End If
                            Next
                            If rowAux Then
                                If MeasureAux Then
                                    .Item(mvarRowCount + mvarFixedRowCount, j) = FormatNumber(MeasureSum, 2, TriState.True, TriState.False, TriState.True) & "%"
                                Else
                                    .Item(mvarRowCount + mvarFixedRowCount, j) = FormatNumber(MeasureSum, 2, TriState.True, TriState.False, TriState.True)
                                End If
                            End If

                            If SumRightBottomStyle.Font.Height + 2 > .Rows(mvarRowCount + mvarFixedRowCount).Height Then _
                                .Rows(mvarRowCount + mvarFixedRowCount).Height = SumRightBottomStyle.Font.Height + 2
                            .SetCellStyle(mvarRowCount + mvarFixedRowCount, j, SumRightBottomStyle)

                        Next

                        ' Columns are auto-sized before the header captions are written, so the
                        ' widths follow the data and totals rather than the captions.
                        For i = 0 To .Cols.Count - 1
                            .AutoSizeCol(i)
                        Next

                        '''''''''''''''''''''''''''''''
                        '''''Cabecera de las nuevas columnas
                        '''''''''''''''''''''''''''''''
                        'Bucle para los diferentes datos que mostramos

                        'Fila donde se inicia
                        MyRowCount = 0
                        ' Each fixed row gets one caption per measure in the sum columns. Example:
                        ' with 2 fixed rows, 3 measures and sum columns starting at 6, the cells
                        ' (0,6) to (0,8) and (1,6) to (1,8) get the captions.
                        For i = 0 To mvarFixedRowCount - 1
                            LoopCount = mvarColumnCount + mvarFixedColumnCount
                            For j = 0 To Me.QueryMeasures.Count - 1
                                .Item(MyRowCount, LoopCount) = Me.QueryMeasures(j).MeasureCaption & " ()"
                                ' Column merging is switched on for each caption column, so the
                                ' same caption stacked in several fixed rows can join into one
                                ' header cell.
                                .SetCellStyle(MyRowCount, LoopCount, SumExtraColumnHeaderStyle)

                                If SumExtraColumnHeaderStyle.Font.Height + 2 > .Rows(MyRowCount).Height Then _
                                    .Rows(MyRowCount).Height = SumExtraColumnHeaderStyle.Font.Height + 2

                                ''''Para que las une
                                .Cols(LoopCount).AllowMerging = True
                                LoopCount += 1
                            Next
                            MyRowCount += 1
                        Next

                        .Redraw = True
                    End With

                ' In this layout the single sum column is the last grid column, and there is one
                ' sum row per measure, starting at mvarRowCount + mvarFixedRowCount.
                Case 1  'Eje de filas
                    With MyGridControl
                        .Redraw = False

                        'Cabecera de la nueva columna
                        AllowMerge(MyGridControl)
                        ' Every fixed row of the last column gets the label "Sum", and merging on
                        ' that column lets the stacked labels join.
                        LoopCount = .Cols.Count - 1
                        For i = 0 To mvarFixedRowCount - 1
                            .Item(i, LoopCount) = "Sum"
                            .SetCellStyle(i, LoopCount, SumExtraColumnHeaderStyle)

                            If SumExtraColumnHeaderStyle.Font.Height + 2 > .Rows(i).Height Then _
                                .Rows(i).Height = SumExtraColumnHeaderStyle.Font.Height + 2

                        Next

                        'Para que las une
                        .Cols(LoopCount).AllowMerging = True


                        ''''''''''''''''''''''''''''''''''
                        ''''Leyendas extra
                        ''''''''''''''''''''''''''''''''''
                        MyRowCount = mvarRowCount + mvarFixedRowCount
                        ' Each measure's sum row carries its caption in all fixed columns. Row
                        ' merging is allowed so that the repeated caption can span them.
                        For i = 0 To Me.QueryMeasures.Count - 1
                            For j = 0 To mvarFixedColumnCount - 1
                                .Item(MyRowCount, j) = Me.QueryMeasures(i).MeasureCaption & " ()"
                                .SetCellStyle(MyRowCount, j, SumExtraRowHeaderStyle)

                                If SumExtraRowHeaderStyle.Font.Height + 2 > .Rows(MyRowCount).Height Then _
                                    .Rows(MyRowCount).Height = SumExtraRowHeaderStyle.Font.Height + 2

                            Next
                            .Rows(MyRowCount).AllowMerging = True
                            MyRowCount += 1
                        Next

                        ''''''''''''''''''''''''''''''''
                        ''''Los diferentes totales (con sumatorios)
                        ''''''''''''''''''''''''''''''''
                        'Los totales por cada columna (medidas)
                        For i = 0 To Me.QueryMeasures.Count - 1
                            ' Column totals. Measure i's total for data column j goes to row
                            ' mvarRowCount + mvarFixedRowCount + i. Example: with 1 fixed row, 4
                            ' data rows and 2 measures, the totals go to rows 5 and 6.
                            MyRowCount = mvarFixedRowCount
                            For j = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                MeasureSum = 0
                                tempCount = 0
                                rowAux = False
                                MeasureAux = False
                                For k = MyRowCount To .Rows.Count - mvarSumRowCount - 1
                                    tempAdomdCell = Nothing
                                    tempQueryMeasure = Nothing

                                    If (Not (.GetUserData(k, j) Is Nothing)) AndAlso _
    ((.GetUserData(k, j)).GetType Is GetType(Cell)) Then tempAdomdCell = .GetUserData(k, j)
                                    If Not tempAdomdCell Is Nothing Then tempQueryMeasure = GetFastQueryMeasure(MyGridControl, k, j)

                                    If (Not (tempQueryMeasure Is Nothing)) AndAlso tempQueryMeasure.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) AndAlso tempQueryMeasure.IsNumeric Then
                                        rowAux = True
                                        tempCount += 1
                                        If Not tempAdomdCell.Value Is Nothing Then
                                            MeasureSum += CDbl(tempAdomdCell.Value)

                                            If Not tempAdomdCell.FormattedValue Is Nothing Then

                                                MeasureAux = (tempAdomdCell.FormattedValue.IndexOf("%") <> -1)
                                            End If
                                        End If
                                    End If
                                Next
                                If rowAux Then
                                    If MeasureAux Then
                                        MeasureSum *= 100
                                        ' The ×100 scaling and the "%" suffix follow the same rule
                                        ' as the row totals in the other layout, so percentage
                                        ' totals are stored as text like "37.50%".
                                        .Item(mvarRowCount + mvarFixedRowCount + i, j) = FormatNumber(MeasureSum, 2, TriState.True, TriState.False, TriState.True) & "%"
                                    Else
                                        .Item(mvarRowCount + mvarFixedRowCount + i, j) = FormatNumber(MeasureSum, 2, TriState.True, TriState.False, TriState.True)
                                    End If
                                End If
                                ' The style and height are applied even when no cell of measure i
                                ' is found in the column, so the whole sum row looks alike.
                                .SetCellStyle(mvarRowCount + mvarFixedRowCount + i, j, SumBottonStyle)
                                If SumBottonStyle.Font.Height + 2 > .Rows(mvarRowCount + mvarFixedRowCount + i).Height Then _
                                    .Rows(mvarRowCount + mvarFixedRowCount + i).Height = SumBottonStyle.Font.Height + 2
                            Next
                        Next

                        'Los totales por cada fila (medidas)
                        For i = 0 To Me.QueryMeasures.Count - 1
                            ' Row totals. All measures write into the one sum column, and a pass
                            ' with no match in row j leaves the text unchanged, so the last
                            ' measure with matching cells in that row decides the shown total.
                            MyRowCount = mvarFixedRowCount
                            For j = MyRowCount To .Rows.Count - mvarSumRowCount - 1
                                MeasureSum = 0
                                tempCount = 0
                                rowAux = False
                                MeasureAux = False
                                For k = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    tempAdomdCell = Nothing
                                    tempQueryMeasure = Nothing

                                    If (Not (.GetUserData(j, k) Is Nothing)) AndAlso _
    ((.GetUserData(j, k)).GetType Is GetType(Cell)) Then tempAdomdCell = .GetUserData(j, k)
                                    If Not tempAdomdCell Is Nothing Then tempQueryMeasure = GetFastQueryMeasure(MyGridControl, j, k)

                                    If (Not (tempQueryMeasure Is Nothing)) AndAlso tempQueryMeasure.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) AndAlso tempQueryMeasure.IsNumeric Then
                                        rowAux = True
                                        tempCount += 1
                                        If Not tempAdomdCell.Value Is Nothing Then
                                            MeasureSum += CDbl(tempAdomdCell.Value)

                                            If Not tempAdomdCell.FormattedValue Is Nothing Then

                                                MeasureAux = (tempAdomdCell.FormattedValue.IndexOf("%") <> -1)
                                            End If
                                        End If
                                    End If
                                Next
                                If rowAux Then
                                    If MeasureAux Then
                                        MeasureSum *= 100
                                        ' The user data holds the scaled value, for example 37.5
                                        ' for 37.50%, the same number as the text.
                                        .Item(j, mvarColumnCount + mvarFixedColumnCount) = FormatNumber(MeasureSum, 2, TriState.True, TriState.False, TriState.True) & "%"
                                        .SetUserData(j, mvarColumnCount + mvarFixedColumnCount, MeasureSum)
                                    Else
                                        .Item(j, mvarColumnCount + mvarFixedColumnCount) = FormatNumber(MeasureSum, 2, TriState.True, TriState.False, TriState.True)
                                        .SetUserData(j, mvarColumnCount + mvarFixedColumnCount, MeasureSum)
                                    End If
                                ElseIf i = 0 Then
                                    ' Rows without cells of the first measure start with 0.0 as
                                    ' user data; later measures keep the value already stored.
                                    .SetUserData(j, mvarColumnCount + mvarFixedColumnCount, 0.0)
                                End If
                                ' The style and height are set on every pass, so the cell is
                                ' styled even if no measure matched in that row.
                                .SetCellStyle(j, mvarColumnCount + mvarFixedColumnCount, SumRightStyle)
                                If SumRightStyle.Font.Height + 2 > .Rows(j).Height Then _
                                    .Rows(j).Height = SumRightStyle.Font.Height + 2
                            Next
                        Next

                        'El Total General
                        MyRowCount = mvarFixedRowCount + mvarRowCount
                        ' Grand totals for the per-measure sum rows are built from their text
                        ' across the data columns. These rows already hold column totals, so the
                        ' loop must run after the column-total pass.
                        For j = MyRowCount To .Rows.Count - 1
                            MeasureSum = 0
                            tempCount = 0
                            rowAux = False
                            MeasureAux = False

                            For k = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                tempCount += 1

                                CellValue = .Item(j, k)
                                If CellValue Is Nothing Then CellValue = 0

                                ' A sum cell shown as a percentage carries a "%" suffix. Removing
                                ' the last character turns "37.50%" back into "37.50", which is
                                ' already scaled, so no further ×100 is applied here.
                                MeasureAux = (CellValue.ToString.IndexOf("%") <> -1)
                                ' Len of the cell value is taken on the original string, so
                                ' exactly one trailing character is removed from the text.
                                If MeasureAux Then CellValue = Left(CStr(CellValue), Len(CellValue) - 1)

                                If CommonRoutines.IsNumericVariant(CellValue) Then
                                    rowAux = True
                                    MeasureSum += CDbl(CellValue)
                                End If

                            Next
                            If rowAux Then
                                ' The flag is reassigned for every data column, so the "%" suffix
                                ' on the grand total follows the text of the last data column in
                                ' that row. Example: "12.50%" and "25.00%" give 37.5, shown as
                                ' "37.50%".
                                If MeasureAux Then
                                    .Item(j, mvarColumnCount + mvarFixedColumnCount) = FormatNumber(MeasureSum, 2, TriState.True, TriState.False, TriState.True) & "%"
                                Else
                                    .Item(j, mvarColumnCount + mvarFixedColumnCount) = FormatNumber(MeasureSum, 2, TriState.True, TriState.False, TriState.True)
                                End If
                            End If
                            .SetCellStyle(j, mvarColumnCount + mvarFixedColumnCount, SumRightBottomStyle)
                            If SumRightBottomStyle.Font.Height + 2 > .Rows(j).Height Then _
                                .Rows(j).Height = SumRightBottomStyle.Font.Height + 2
                        Next

                        ' Auto-sizing runs after all totals are written, so the widths account for
                        ' the sum text.
                        For i = 0 To .Cols.Count - 1
                            .AutoSizeCol(i)
                        Next
                        .Redraw = True
                    End With
            End Select

        Catch ex As Exception
            ' Any exception ends the work with painting turned back on, so the grid does not stay
            ' frozen. The exception is not rethrown, and the cells already written stay in the
            ' grid.
            MyGridControl.Redraw = True
        End Try

    End Sub

End Class
End Namespace
