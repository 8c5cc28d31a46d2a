' Fills a C1FlexGrid with a dissipation view of a query result: each numeric cell shows its
' original value minus the average of its measure, and sum rows and columns are added per measure.
' ShowDissipationInSet sizes the grid from the class's shared row, column and fixed counts, plus a
' sum band whose width depends on whether measures lie on columns or rows. It then reads the
' QueryTableCell kept as user data in each data cell and writes the deviation to both the grid and
' the cell's PercentInSet. Only after that does it total the values already written to the grid
' into the sum band. When no data array is loaded it hands over to ShowDissipationInSetDataFast.
' RightCornerStyle and RightExtraColumnMeasure_Full1 map a sum-column header back to its
' QueryMeasure by trimming the header text and matching it by unique name or by caption.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

    ''' <summary>
    ''' Each branch switches grid redraw off, and it is switched back on after the Select, so redraw
    ''' is restored even when a branch's Catch swallows an error. MyImageList16Olap is passed on
    ''' only to the fast variant.
    ''' </summary>
    Private Sub ShowDissipationInSet(ByRef MyGridControl As C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)
        Dim DisBottomStyle As CellStyle
        Dim DisRightSt As CellStyle
        Dim DisLastStyle As CellStyle
        Dim DisRightBottomStyle As CellStyle
        Dim DisStyle As CellStyle
        Dim DisStyleFix As CellStyle
        Dim r As Integer
        Dim c As Integer
        Dim t As Integer
        Dim avg As Double = 0
        Dim counterRC As Integer
        Dim foun As Boolean
        Dim SumHelper As Double

        ' Without a column axis nothing is drawn, and Redraw is left as it was, because the method
        ' returns before either branch runs.
        If mvarColumnAxis Is Nothing Then Exit Sub
        If mvarDataArray Is Nothing Then
            ' With no data array the fast variant does all the work, and the sizing and styling
            ' below are skipped.
            ShowDissipationInSetDataFast(MyGridControl, MyImageList16Olap)
            Exit Sub
        End If
        ' The sum band adds lines on both sides. The side holding the measures gets one line per
        ' measure, so three measures on columns give 1 extra row and 3 extra columns.
        mvarSumRowCount = 0
        mvarSumColumnCount = 0
        If mvarColumnAxis Is Nothing Then Exit Sub
        Select Case MeasuresAxisPosition
            Case MeasuresPosition.MeasuresINCols
                mvarSumRowCount = 1
                mvarSumColumnCount = QueryMeasures.Count
            Case MeasuresPosition.MeasuresInROWS
                mvarSumRowCount = QueryMeasures.Count
                mvarSumColumnCount = 1
        End Select
        With MyGridControl
            ' The data area runs from the fixed count up to the fixed count plus the row or column
            ' count minus one, and the sum band follows right after it. Every loop below subtracts
            ' the sum band from .Rows.Count or .Cols.Count so it stays inside the data area.
            .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
            .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
        End With
        ' These five styles are built once here and reused for the sum column, the sum row and the
        ' corner cells in either branch.
        DisBottomStyle = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
        DisRightSt = StyleRight(MyGridControl, "QuerySumsRightStyle")
        DisRightBottomStyle = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")
        DisLastStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
        DisStyleFix = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

        Select Case MeasuresAxisPosition
            Case MeasuresPosition.MeasuresINCols
                Try
                    With MyGridControl
                        .Redraw = False
                        AllowMerge(MyGridControl)
                        MeasuresInCOLSsetFixedCols(MyGridControl, DisStyleFix, Global.GarroTix.My.Resources.CubePlayerLocalization.Z0012_DISSIPATION)
                        MeasuresInCOLSsetFixedRows(MyGridControl, DisLastStyle)

                        'No it/bit.../\/\/\...
                        For r = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                            ' In this branch r walks columns and c walks rows, so GetUserData(c,
                            ' r) is row-first. Each data cell holding a QueryTableCell gets its
                            ' deviation. A non-numeric measure keeps its original value and gets
                            ' no dissipation style.
                            SumHelper = 0
                            For c = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                Dim QTC As QueryTableCell = MyGridControl.GetUserData(c, r)
                                If QTC IsNot Nothing Then
                                    If QTC.QueryMeasure.IsNumeric Then
                                        ' A zero count skips the division and sets avg to 0.
                                        ' Example: a total of 300 over 4 cells gives avg 75, and a
                                        ' value of 90 becomes 15.
                                        If QTC.QueryMeasure.MeasureTrueCellCount = 0 Then
                                            avg = 0
                                        Else
                                            avg = QTC.QueryMeasure.MeasureTotalSum / QTC.QueryMeasure.MeasureTrueCellCount
                                        End If
                                        ' An empty or missing original value counts as zero. With
                                        ' an average of 40 (120 over 3 cells), that cell shows -40
                                        ' rather than staying blank.
                                        If QTC.ValueOriginal IsNot Nothing AndAlso Not String.IsNullOrEmpty(QTC.ValueOriginal) Then
                                            Dim temp As Double = CType(QTC.ValueOriginal, Double) - avg
                                            SumHelper += temp
                                            ' The deviation is stored in both the grid cell and
                                            ' PercentInSet. The sum passes below read it back from
                                            ' the grid, not from the QueryTableCell.
                                            .Item(c, r) = temp
                                            QTC.PercentInSet = temp
                                        Else
                                            Dim temp As Double = 0 - avg
                                            SumHelper += temp
                                            .Item(c, r) = temp
                                            QTC.PercentInSet = temp
                                        End If
                                        GetAndSetCellStyle(MyGridControl, QTC.QueryMeasure, c, r, "This_My_Dissip_Style_data_S_")
                                    Else
                                        If QTC.ValueOriginal IsNot Nothing Then .Item(c, r) = QTC.ValueOriginal
                                    End If
                                End If
                            Next c

                        Next r

                        'eddig it/bit.../\/\/\... vegig All iterative Measures one by one
                        For t = 0 To QueryMeasures.Count - 1
                            ' Right sum columns: for each measure t and each data row, the grid
                            ' values of cells tagged with that measure are added across the row.
                            ' The total goes to the sum column at offset t after the data columns,
                            ' so a row whose Sales cells show -5 and 8 gets 3 in the Sales sum
                            ' column.
                            For c = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                SumHelper = 0
                                foun = False
                                counterRC = 0
                                For r = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    Dim QTC As QueryTableCell = MyGridControl.GetUserData(c, r)
                                    If QTC IsNot Nothing Then
                                        If QTC.CellMeasure.Equals(QueryMeasures(t).MeasureName) Then
                                            foun = True
                                            counterRC += 1
                                            If QueryMeasures(t).IsNumeric Then
                                                ' The CType relies on the first pass having written
                                                ' a Double into this cell. Cells of a non-numeric
                                                ' measure still set foun, so they are styled but not
                                                ' summed.
                                                Dim Helper As Double = CType(.Item(c, r), Double)
                                                SumHelper += Helper
                                            End If
                                        End If
                                    End If
                                Next
                                If foun Then
                                    If QueryMeasures(t).IsNumeric Then
                                        .Item(c, mvarColumnCount + mvarFixedColumnCount + t) = SumHelper
                                        ' The sum cell's user data becomes the Double total
                                        ' instead of a QueryTableCell. The loops here stop before
                                        ' the sum band, so this value is never read back as a
                                        ' QueryTableCell.
                                        .SetUserData(c, mvarColumnCount + mvarFixedColumnCount + t, SumHelper)
                                    End If
                                    Dim DS1 As CellStyle = ReturnCellStyle(MyGridControl, QueryMeasures(t), c, mvarColumnCount + mvarFixedColumnCount + t, DisRightSt, "This_diss_data_Bit_Right_")
                                    .SetCellStyle(c, mvarColumnCount + mvarFixedColumnCount + t, DS1)
                                End If
                            Next c
                        Next t
                        'eddig it/bit.../\/\/\... vegig All iterative Measures one by one

                        'Sz(g)... Bit Corner...One by One.
                        For t = 0 To QueryMeasures.Count - 1
                            ' Bottom sum row: the scan down a column stops at the first populated
                            ' cell whose measure differs from t. A column is therefore totalled
                            ' only under the measure of its first populated cell, and any other t
                            ' leaves it untouched.
                            For r = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                SumHelper = 0
                                counterRC = 0
                                foun = False
                                For c = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                    Dim QTC As QueryTableCell = MyGridControl.GetUserData(c, r)
                                    If QTC IsNot Nothing Then
                                        If QTC.CellMeasure.Equals(QueryMeasures(t).MeasureName) Then
                                            counterRC += 1
                                            foun = True
                                            If QueryMeasures(t).IsNumeric Then
                                                SumHelper += CType(.Item(c, r), Double)
                                            End If
                                        Else
                                            Exit For
                                        End If
                                    End If
                                Next
                                If foun Then
                                    If QueryMeasures(t).IsNumeric Then
                                        ' All measures share the single bottom row in this branch,
                                        ' because mvarSumRowCount is 1 here.
                                        .Item(mvarRowCount + mvarFixedRowCount, r) = SumHelper
                                    End If
                                    Dim DS As CellStyle = ReturnCellStyle(MyGridControl, QueryMeasures(t), mvarRowCount + mvarFixedRowCount, r, DisBottomStyle, "This_diss_data_Bit_SBot_")
                                    .SetCellStyle(mvarRowCount + mvarFixedRowCount, r, DS)
                                End If
                            Next
                        Next
                        'Sz(g)... Bit Right
                        'Sz(g)... Bit Corner
                        For r = mvarColumnCount + mvarFixedColumnCount To .Cols.Count - 1
                            ' Bottom cells under the sum columns are blanked and given the corner
                            ' style. The bottom-sum loop stops before these columns, so no
                            ' computed total is lost.
                            .Item(mvarRowCount + mvarFixedRowCount, r) = ""
                            .SetCellStyle(mvarRowCount + mvarFixedRowCount, r, DisRightBottomStyle)
                        Next
                    End With 'With MyGrid
                    ' Filters are switched on for this layout, while the measures-on-rows branch
                    ' switches them off.
                    SetFiltersOnGridOn(MyGridControl)
                    SetFullViewFilterFormatedView(MyGridControl, "")
                    RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0, 0, "")
                Catch ex As Exception
                    ' An error anywhere in this branch is reported once, and the grid is left
                    ' partly filled. Redraw is still restored after the Select.
                    ErrorMessage("Dissipation - Full View", ex.Message, "Axis 0")
                End Try

            Case MeasuresPosition.MeasuresInROWS
                Try
                    With MyGridControl
                        .Redraw = False
                        AllowMerge(MyGridControl)
                        MeasuresInROWSsetFixedRows(MyGridControl, DisLastStyle, Global.GarroTix.My.Resources.CubePlayerLocalization.Z0012_DISSIPATION)
                        MeasuresInROWSsetFIXEDCols(MyGridControl, DisStyleFix)

                        'No it/bit.../\/\/\...
                        For r = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                            ' Here r is the row and c the column, matching GetUserData(r, c).
                            ' Unlike the columns branch, the dissipation style is also applied to
                            ' cells of non-numeric measures.
                            SumHelper = 0
                            For c = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                Dim QTC As QueryTableCell = MyGridControl.GetUserData(r, c)
                                If QTC IsNot Nothing Then
                                    If QTC.QueryMeasure.IsNumeric Then
                                        If QTC.QueryMeasure.MeasureTrueCellCount = 0 Then
                                            avg = 0
                                        Else
                                            ' The average comes from the cell's own measure, so
                                            ' cells of different measures in one grid are each
                                            ' measured against their own mean.
                                            avg = QTC.QueryMeasure.MeasureTotalSum / QTC.QueryMeasure.MeasureTrueCellCount
                                        End If
                                        If QTC.ValueOriginal IsNot Nothing AndAlso Not String.IsNullOrEmpty(QTC.ValueOriginal) Then
                                            Dim temp As Double = CType(QTC.ValueOriginal, Double) - avg
                                            SumHelper += temp
                                            .Item(r, c) = temp
                                            QTC.PercentInSet = temp
                                        Else
                                            Dim temp As Double = 0 - avg
                                            SumHelper += temp
                                            .Item(r, c) = temp
                                            QTC.PercentInSet = temp
                                        End If
                                    Else
                                        If QTC.ValueOriginal IsNot Nothing Then .Item(r, c) = QTC.ValueOriginal
                                    End If
                                    GetAndSetCellStyle(MyGridControl, QTC.QueryMeasure, r, c, "This_My_Dissip_Style_data_S_")
                                End If
                            Next c

                        Next r
                        'eddig it/bit.../\/\/\... vegig All iterative Measures one by one
                        Try
                            ' Right sum column: with measures on rows there is only one sum
                            ' column, so every measure writes into the same index. Because the
                            ' scan exits on the first mismatch, each row is totalled only under
                            ' the measure of its first populated cell.
                            For t = 0 To QueryMeasures.Count - 1
                                For r = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                    SumHelper = 0
                                    counterRC = 0
                                    foun = False
                                    For c = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                        Dim QTC As QueryTableCell = MyGridControl.GetUserData(r, c)
                                        If QTC IsNot Nothing Then
                                            If QTC.CellMeasure.Equals(QueryMeasures(t).MeasureName) Then
                                                foun = True
                                                counterRC += 1
                                                If QueryMeasures(t).IsNumeric Then
                                                    SumHelper += CType(.Item(r, c), Double)
                                                End If
                                            Else
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    If foun Then
                                        If QueryMeasures(t).IsNumeric Then
                                            .Item(r, mvarColumnCount + mvarFixedColumnCount) = SumHelper
                                            .SetUserData(r, mvarColumnCount + mvarFixedColumnCount, SumHelper)
                                        End If
                                        Dim DS As CellStyle = ReturnCellStyle(MyGridControl, QueryMeasures(t), r, mvarColumnCount + mvarFixedColumnCount, DisRightSt, "This_diss_data_Bit_Right_")
                                        .SetCellStyle(r, mvarColumnCount + mvarFixedColumnCount, DS)
                                    End If
                                Next r
                            Next t
                        Catch ex As Exception
                            ' An error in the right-sum pass is shown in a message box and does
                            ' not stop the bottom-sum pass or the corner step.
                            MessageBox.Show("Dissipation Full View, sums right" & ControlChars.NewLine & ex.Message, "Cubelayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                        'eddig it/bit.../\/\/\... vegig All iterative Measures one by one
                        'Sz(g)... Bit Right
                        counterRC = 0
                        Try
                            ' Bottom sum rows: each measure gets its own row at offset t after the
                            ' data rows. A column is summed over every row tagged with measure t,
                            ' and rows of other measures are skipped rather than ending the scan.
                            ' For example, if Qty rows show -2 and 6 in a column, the Qty bottom
                            ' row gets 4.
                            For t = 0 To QueryMeasures.Count - 1
                                For c = mvarFixedColumnCount To .Cols.Count - mvarSumColumnCount - 1
                                    SumHelper = 0
                                    counterRC = 0
                                    foun = False
                                    For r = mvarFixedRowCount To .Rows.Count - mvarSumRowCount - 1
                                        Dim QTC As QueryTableCell = MyGridControl.GetUserData(r, c)
                                        If QTC IsNot Nothing Then
                                            If QTC.CellMeasure.Equals(QueryMeasures(t).MeasureName) Then
                                                foun = True
                                                counterRC += 1
                                                If QueryMeasures(t).IsNumeric Then
                                                    SumHelper += CType(.Item(r, c), Double)
                                                End If
                                            End If
                                        End If
                                    Next
                                    If foun Then
                                        counterRC += 1
                                        If QueryMeasures(t).IsNumeric Then
                                            .Item(mvarRowCount + mvarFixedRowCount + t, c) = SumHelper
                                            .SetUserData(mvarRowCount + mvarFixedRowCount + t, c, SumHelper)
                                        End If
                                        DisStyle = Nothing
                                        Dim DS As CellStyle = ReturnCellStyle(MyGridControl, QueryMeasures(t), mvarRowCount + mvarFixedRowCount + t, c, DisBottomStyle, "This_diss_data_Bit_Axis1_Bottom_")
                                        .SetCellStyle(mvarRowCount + mvarFixedRowCount + t, c, DS)
                                    End If
                                Next
                            Next
                            'Sz(g)... Bit Bottom
                        Catch ex As Exception
                            MessageBox.Show("Dissipation Full View, sums bottom" & ControlChars.NewLine & ex.Message, "Cubelayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                        'Sz(g)... Bit Corner
                        For c = mvarRowCount + mvarFixedRowCount To .Rows.Count - 1
                            .Item(c, .Cols.Count - 1) = ""
                            .SetCellStyle(c, .Cols.Count - 1, DisRightBottomStyle)
                        Next
                    End With
                    ' Filters are switched off for the measures-on-rows layout.
                    SetFiltersOnGridOff(MyGridControl)
                Catch ex As Exception
                    ErrorMessage("Dissipation - Full View", ex.Message, "Axis 1")
                End Try
        End Select
        ' This line is reached after either branch, even when that branch's Try caught an error.
        MyGridControl.Redraw = True
    End Sub

    'Row Col STR SUM FOUND SUMmit SZA(M)
    Private Sub RightCornerStyle(ByRef MyGrid As C1FlexGrid, ByVal Row As Integer, ByVal Column As Integer, _
                               ByVal MyStyle As CellStyle, ByVal Myfound As Boolean, ByVal mysum As Double, _
                               ByVal mycount As Double, Optional ByVal StringFormat As String = "My_Right_Corner_Style")
        ' The header row is the last fixed row, and its text minus the last three characters is
        ' taken as the measure name. For example, "RevenueXYZ" yields "Revenue", which is looked
        ' up first as "[Measures].[Revenue]". This line runs before the Try, so an empty header
        ' cell or a header shorter than three characters throws to the caller.
        Dim s As String = MyGrid.Item(mvarFixedRowCount - 1, Column).ToString().Substring(0, MyGrid.Item(mvarFixedRowCount - 1, Column).ToString().Length - 3)
        Dim DS1 As CellStyle = MyStyle
        Dim mycube As QueryMeasure
        Try
            ' The lookup tries the unique name first and then the caption, and the first caption
            ' match wins.
            mycube = QueryMeasures(String.Format("[Measures].[{0}]", s))
            If mycube Is Nothing Then
                For Each item As QueryMeasure In QueryMeasures
                    If s = item.MeasureCaption Then
                        mycube = item
                        Exit For
                    End If
                Next item
            End If
            ' If neither lookup yields a measure, the passed style is applied and no value is
            ' written.
            If mycube IsNot Nothing Then
                If Myfound Then
                    If mycube.IsNumeric Then
                        ' The incoming sum becomes an average before it is written: a sum of 30
                        ' over a count of 4 gives 7.5. A zero count gives an infinite or NaN
                        ' Double, not an exception.
                        mysum = mysum / mycount
                        MyGrid.Item(Row, Column) = mysum
                    End If
                    ' With "PSET", DS1 is the same CellStyle object that was passed in, so setting
                    ' its format changes every cell that uses that style.
                    If StringFormat = "PSET" Then
                        DS1 = MyStyle
                        DS1.Format = "0.00%"
                    Else
                        DS1 = ReturnCellStyle(MyGrid, mycube, Row, Column, MyStyle, StringFormat)
                    End If
                    MyGrid.SetCellStyle(Row, Column, DS1)
                End If
            Else
                MyGrid.SetCellStyle(Row, Column, MyStyle)
            End If
            ' The row height only grows, to the style's font height plus RowHeightConstant, and is
            ' never reduced.
            If (DS1.Font.Height + RowHeightConstant) > MyGrid.Rows(Row).Height Then
                MyGrid.Rows(Row).Height = DS1.Font.Height + RowHeightConstant
            End If
        Catch ex As Exception
            ErrorMessage("RightCorner Style", ex.Message, " ")
        End Try
    End Sub
    ''' <summary>
    ''' Scans the sum-column headers the same way as RightCornerStyle. It returns the first
    ''' measure found by unique name or by caption; otherwise the function ends returning
    ''' Nothing.
    ''' </summary>
    Private Function RightExtraColumnMeasure_Full1(ByRef MyGrid As C1FlexGrid, ByVal Row As Integer, ByVal Column As Integer, _
                               ByVal MyStyle As CellStyle, ByVal Myfound As Boolean, ByVal mysum As Double, _
                               ByVal mycount As Double, Optional ByVal StringFormat As String = "My_Right_Corner_Style") As QueryMeasure
        Dim s As String
        Dim DS1 As CellStyle
        Dim mycube As QueryMeasure
        Try
            ' Only the sum columns directly after the data columns are scanned. With no sum
            ' columns the loop does not run and Nothing is returned.
            For i As Integer = mvarColumnCount + mvarFixedColumnCount To mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount - 1
                s = MyGrid.Item(mvarFixedRowCount - 1, i).ToString().Substring(0, MyGrid.Item(mvarFixedRowCount - 1, i).ToString().Length - 3)
                DS1 = MyStyle
                ' The first sum column whose trimmed header resolves to a measure ends the scan,
                ' so later sum columns are never examined.
                mycube = QueryMeasures(String.Format("[Measures].[{0}]", s))
                If mycube Is Nothing Then
                    For Each item As QueryMeasure In QueryMeasures
                        If s = item.MeasureCaption Then
                            mycube = item
                            Return item
                        End If
                    Next item
                End If
                If mycube IsNot Nothing Then Return mycube
            Next
        Catch ex As Exception
            ' Unlike RightCornerStyle, the header trimming here is inside the Try. A short or
            ' empty header is therefore reported here rather than thrown to the caller.
            ErrorMessage("RightCorner Style", ex.Message, " ")
        End Try
    End Function

End Class
End Namespace
