' Fills in the total cells of a C1FlexGrid that shows query results with measures on the column
' axis. One total column per query measure sits to the right of the data columns, at
' mvarColumnCount + mvarFixedColumnCount + i, and a total row sits below the data at mvarRowCount
' + mvarFixedRowCount. The methods also fill the corner where the two meet and write the header
' captions above the total columns. Data cells are recognised by a Cell object stored as the
' grid's UserData, and each column's measure comes from GetFastQueryMeasure. The TipOperacije code
' selects summing, averaging or a share of NovaSuma. The right-corner pass sums values already
' written into the total columns, so it has to run after those columns are filled.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid
Imports Microsoft.AnalysisServices.AdomdClient

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult

    ''' <summary>
    ''' Writes one right-hand total per visible data row for each query measure. It scans every data
    ''' column whose measure name matches, and it also rewrites the data cells themselves unless the
    ''' mode is PSER. Row totals are kept only when the measure is numeric, every matching cell held
    ''' a numeric value, and at least one value was nonzero.
    ''' </summary>
    Private Sub MeasuresInCOLSdataRight_BackUp(ByRef ThisGrid As C1FlexGrid, _
                                          ByVal MyStyle As CellStyle, _
                                           ByVal StringFormat As String, _
                                           Optional ByVal TipOperacije As String = "SUM")

        ' maxmeas, PrRow and OnlyNumbers are reset for each row, so they describe the current row
        ' only. PerCell carries over between rows but is reassigned before it is read.
        Dim maxmeas As Boolean = False
        Dim PrRow As Integer = 0
        Dim PerCell As Double = 0
        Dim PrC As Boolean = False
        ' PrvaVrednost is never assigned in this method, so it stays 0 and subtracting it leaves
        ' each cell value unchanged.
        Dim PrvaVrednost As Double = 0
        Dim OnlyNumbers As Boolean = True
        For i As Integer = 0 To QueryMeasures.Count - 1          'za svaki računati Measure na gridu

            Dim FixedRowCount As Integer = mvarFixedRowCount

            PrC = Me.QueryMeasures(i).IsNumeric
            ' Only data rows are scanned. Fixed header rows and the trailing mvarSumRowCount total
            ' rows are excluded, and hidden rows are skipped so they add nothing to the totals.
            For ll As Integer = FixedRowCount To ThisGrid.Rows.Count - mvarSumRowCount - 1              'prada i redovi tipa All i prazni za koje u nextu očekuje da se tamo upisuje prva vrednost
                If Not ThisGrid.Rows(ll).Visible Then Continue For
                Dim MySum As Double = 0
                Dim RowNonEmpty As Boolean = False
                maxmeas = False
                PrRow = 0
                OnlyNumbers = True
                For k As Integer = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1
                    Dim thisCell As Cell = Nothing
                    Dim thisFQM As QueryMeasure = Nothing
                    ' A grid position counts as a data cell only when its UserData is exactly of
                    ' type Cell. Other user data, or none at all, leaves thisCell Nothing, and the
                    ' column is ignored.
                    If Not ThisGrid.GetUserData(ll, k) Is Nothing AndAlso ThisGrid.GetUserData(ll, k).GetType Is GetType(Cell) Then
                        thisCell = ThisGrid.GetUserData(ll, k)
                    End If
                    If Not thisCell Is Nothing Then
                        ' The measure is looked up from the column alone, using the
                        ' mvarFixedRowCount and k arguments. Every row therefore sees the same
                        ' measure for a given column k.
                        thisFQM = GetFastQueryMeasure(ThisGrid, mvarFixedRowCount, k)
                    End If
                    If Not thisFQM Is Nothing AndAlso thisFQM.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) Then

                        RowNonEmpty = True
                        PrRow += 1

                        If thisFQM.IsNumeric Then

                            ' A single non-numeric value in a numeric measure sets OnlyNumbers to
                            ' False and jumps straight to the total step. The remaining columns of
                            ' that row are neither summed nor restyled, and the row's total is not
                            ' written.
                            If Not thisCell.Value Is Nothing AndAlso Not Microsoft.VisualBasic.IsNumeric(thisCell.Value) Then
                                OnlyNumbers = False
                                RowNonEmpty = True
                                GoTo Iducislucaj
                            End If

                            ' Zero and empty values are left out of the sum and their grid cell is
                            ' cleared. A measure whose MeasureTotalSum is 0 gets every cell
                            ' cleared and never sets maxmeas, so it receives no total value.
                            If Not thisCell.Value Is Nothing AndAlso CDbl(thisCell.Value) <> 0 AndAlso Me.QueryMeasures(i).MeasureTotalSum <> 0 Then

                                maxmeas = True
                                Dim nekiBroj As Double = CDbl(thisCell.Value) - PrvaVrednost
                                MySum += nekiBroj
                                ' In PSER mode the data cells keep their current contents and
                                ' style; only the total column is written.
                                If Not TipOperacije = "PSER" Then ThisGrid(ll, k) = nekiBroj
                            Else
                                If Not TipOperacije = "PSER" Then ThisGrid(ll, k) = Nothing
                            End If
                        Else
                            If Not TipOperacije = "PSER" Then MyCellIfNotValue(ThisGrid, ll, k, thisCell, Me.QueryMeasures(i))
                        End If
                        If Not TipOperacije = "PSER" Then GetAndSetCellStyle(ThisGrid, Me.QueryMeasures(i), ll, k, "My_Style_")

                    End If
                Next
Iducislucaj:
                ' 23. May 2005 (izmene zbog odgovora na 275.)
                If TipOperacije = "SUM" Then
                    If RowNonEmpty Then
                        If PrC AndAlso OnlyNumbers AndAlso maxmeas Then
                            ' The result is stored both as the cell's display value and as its
                            ' UserData. A cell in the total column therefore never holds a Cell
                            ' object, which keeps it out of the data-cell test above.
                            ThisGrid(ll, mvarColumnCount + mvarFixedColumnCount + i) = MySum
                            ThisGrid.SetUserData(ll, mvarColumnCount + mvarFixedColumnCount + i, MySum)
                        End If
                        SetOnlyCellStyle(ThisGrid, Me.QueryMeasures(i), ll, mvarColumnCount + mvarFixedColumnCount + i, MyStyle, StringFormat)
                    End If

                ElseIf TipOperacije = "AVG" Then
                    If RowNonEmpty Then
                        If Me.QueryMeasures(i).IsNumeric AndAlso OnlyNumbers AndAlso maxmeas Then
                            If PrRow > 0 Then
                                ' PrRow counts every matching column, including zero and empty
                                ' ones. For example, three matching cells holding 4, empty and 8
                                ' give MySum 12 and PrRow 3, so the average written is 4.
                                MySum = MySum / PrRow
                                ThisGrid(ll, mvarColumnCount + mvarFixedColumnCount + i) = MySum
                                ThisGrid.SetUserData(ll, mvarColumnCount + mvarFixedColumnCount + i, MySum)
                            End If
                        End If
                        SetOnlyCellStyle(ThisGrid, Me.QueryMeasures(i), ll, mvarColumnCount + mvarFixedColumnCount + i, MyStyle, StringFormat)
                    End If

                ElseIf TipOperacije = "PSER" Then
                    If RowNonEmpty Then
                        If Me.QueryMeasures(i).IsNumeric AndAlso OnlyNumbers AndAlso maxmeas Then
                            ' The row share is MySum divided by NovaSuma for the measure. For
                            ' example, a row sum of 25 against 200 gives 0.125. When NovaSuma is 0
                            ' the cell only gets the percentage style.
                            PerCell = Me.NovaSuma(Me.QueryMeasures(i))
                            If PerCell <> 0 Then
                                ThisGrid(ll, mvarColumnCount + mvarFixedColumnCount + i) = (MySum / PerCell)
                                ThisGrid.SetUserData(ll, mvarColumnCount + mvarFixedColumnCount + i, MySum / PerCell)
                            End If
                        End If
                        SetPercentageCellStyle(ThisGrid, Me.QueryMeasures(i), ll, mvarColumnCount + mvarFixedColumnCount + i, MyStyle, StringFormat)
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds the bottom total row: one value per data column, placed at row mvarRowCount +
    ''' mvarFixedRowCount. For each measure i, only columns whose header measure has the same name
    ''' are summed over the visible data rows. Columns with no measure or a non-numeric measure only
    ''' receive styling.
    ''' </summary>
    Private Sub MeasuresInCOLSdataBottom(ByRef ThisGrid As C1FlexGrid, _
                                           ByVal MyStyle As CellStyle, _
                                           ByVal StringFormat As String, _
                                           Optional ByVal TipOperacije As String = "SUM")

        Dim PrRow As Integer = 0
        Dim PrC As Boolean = False
        Dim c As Boolean
        Dim thisQM As QueryMeasure = Nothing
        Dim Suma As Double = 0
        Dim thisCell As Cell
        Dim PrvaVrednost As Double
        Dim VrednostNumeric As Double = 0
        Dim OnlyNumbers As Boolean = True
        Try

            For i As Integer = 0 To QueryMeasures.Count - 1          'za svaki računati Measure na gridu

                Dim FixedRowCount As Integer = mvarFixedRowCount

                thisQM = Nothing
                PrC = Me.QueryMeasures(i).IsNumeric
                For k As Integer = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1
                    Suma = 0
                    c = False
                    PrRow = 0
                    OnlyNumbers = True
                    thisQM = GetFastQueryMeasure(ThisGrid, mvarFixedRowCount, k)
                    ' A missing or non-numeric column measure jumps past the row scan with c still
                    ' False, so that total cell gets styling but no value. This styling is
                    ' repeated for every measure i.
                    If thisQM Is Nothing OrElse Not thisQM.IsNumeric Then GoTo ceoKod
                    If Not thisQM.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) Then Continue For
                    ' Jumping to Iducislucaj for a hidden row just ends the iteration, just as
                    ' Continue For would. Hidden rows are neither counted nor summed.
                    For iiiip As Integer = FixedRowCount To ThisGrid.Rows.Count - mvarSumRowCount - 1     'prada i redovi tipa All i prazni za koje u nextu očekuje da se tamo upisuje prva vrednost
                        If Not ThisGrid.Rows(iiiip).Visible Then GoTo Iducislucaj
                        thisCell = Nothing
                        thisQM = Nothing
                        If Not ThisGrid.GetUserData(iiiip, k) Is Nothing AndAlso ThisGrid.GetUserData(iiiip, k).GetType Is GetType(Cell) Then
                            thisCell = ThisGrid.GetUserData(iiiip, k)
                        End If
                        c = True
                        PrRow += 1
                        ' 23. May 2005   (izmene zbog odgovora na 275.)
                        Try
                            ' When no Cell object was stored, reading thisCell.Value throws and
                            ' the Catch moves on to the next row. The row has already been counted
                            ' in PrRow at that point, so AVG divides by every visible row.
                            If Not thisCell.Value Is Nothing Then
                            End If
                        Catch es As Exception
                            Continue For
                        End Try
                        ' A non-numeric value stops the scan of this column. OnlyNumbers becomes
                        ' False, so the total cell is styled without a value.
                        If Not thisCell.Value Is Nothing AndAlso Not Microsoft.VisualBasic.IsNumeric(thisCell.Value) Then
                            c = True
                            OnlyNumbers = False
                            GoTo ceoKod
                        End If
                        ' Unlike the right-hand totals, zeros are summed here too. Only a
                        ' MeasureTotalSum of 0 keeps this column's values out of Suma.
                        If Not thisCell.Value Is Nothing AndAlso Me.QueryMeasures(i).MeasureTotalSum <> 0 Then
                            VrednostNumeric = (CDbl(thisCell.Value) - PrvaVrednost)
                            Suma += VrednostNumeric
                        End If
Iducislucaj:

                    Next
ceoKod:
                    ' c is True once any visible row was reached in a matching numeric column.
                    ' Only then is a computed value written; otherwise the cell only gets styling.
                    If c Then
                        If TipOperacije = "SUM" Then 'SUM
                            If PrC AndAlso OnlyNumbers Then
                                ThisGrid(mvarRowCount + mvarFixedRowCount, k) = Suma
                            End If
                            SetOnlyCellStyle(ThisGrid, Me.QueryMeasures(i), mvarRowCount + mvarFixedRowCount, k, MyStyle, StringFormat)
                        ElseIf TipOperacije = "AVG" Then 'AVG
                            If Me.QueryMeasures(i).IsNumeric AndAlso OnlyNumbers Then
                                If PrRow > 0 Then
                                    Suma = Suma / PrRow
                                    ThisGrid(mvarRowCount + mvarFixedRowCount, k) = Suma
                                End If
                            End If
                            SetOnlyCellStyle(ThisGrid, Me.QueryMeasures(i), mvarRowCount + mvarFixedRowCount, k, MyStyle, StringFormat)
                        ElseIf TipOperacije = "PSER" Then 'PSER
                            If Me.QueryMeasures(i).IsNumeric AndAlso OnlyNumbers Then
                                ' In PSER mode the bottom cell is always 1. Because it sums a
                                ' column of shares, it is shown as 100.00%.
                                ThisGrid(mvarRowCount + mvarFixedRowCount, k) = 1 ' dodaj formating kelije
                                ' This assigns Format on the CellStyle object the caller passed
                                ' in. Every later cell styled with MyStyle in this or any other
                                ' method also shows percentages.
                                MyStyle.Format = "0.00%"
                            End If
                            ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount, k, MyStyle)
                            ' The total row is only ever made taller to fit the style's font plus
                            ' RowHeightConstant, never shorter.
                            If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(mvarRowCount + mvarFixedRowCount).Height Then
                                ThisGrid.Rows(mvarRowCount + mvarFixedRowCount).Height = MyStyle.Font.Height + RowHeightConstant
                            End If
                        End If
                    Else
                        If TipOperacije = "SUM" Then 'SUM
                            SetOnlyCellStyle(ThisGrid, Me.QueryMeasures(i), mvarRowCount + mvarFixedRowCount, k, MyStyle, StringFormat)
                        ElseIf TipOperacije = "AVG" Then 'AVG
                            SetOnlyCellStyle(ThisGrid, Me.QueryMeasures(i), mvarRowCount + mvarFixedRowCount, k, MyStyle, StringFormat)
                        ElseIf TipOperacije = "PSER" Then 'PSER
                            ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount, k, MyStyle)
                            If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(mvarRowCount + mvarFixedRowCount).Height Then
                                ThisGrid.Rows(mvarRowCount + mvarFixedRowCount).Height = MyStyle.Font.Height + RowHeightConstant
                            End If
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            ' Any exception ends every remaining measure and column, and is reported under the
            ' name MeasureInColumnsDataBottom with the tag "Axis - 0".
            ErrorMessage("MeasureInColumnsDataBottom", ex.Message, "Axis - 0")
        End Try
    End Sub

    ''' <summary>
    ''' Computes the same bottom totals as MeasuresInCOLSdataBottom, but it resolves the column
    ''' measure inside the row loop and skips rows whose cell is missing. Zero values are left out
    ''' of the sum, and only for numeric measures.
    ''' </summary>
    Private Sub MeasuresInCOLSdataBottom_Bckup(ByRef ThisGrid As C1FlexGrid, _
                                    ByVal MyStyle As CellStyle, _
                                       ByVal StringFormat As String, _
                                       Optional ByVal TipOperacije As String = "SUM")

        Dim PrRow As Integer = 0
        Dim PrC As Boolean = False
        Dim c As Boolean
        Dim thisQM As QueryMeasure = Nothing
        Dim Suma As Double = 0
        Dim thisCell As Cell
        Dim PrvaVrednost As Double
        Dim VrednostNumeric As Double = 0
        Dim OnlyNumbers As Boolean = True
        Try

            For i As Integer = 0 To QueryMeasures.Count - 1          'za svaki računati Measure na gridu

                Dim FixedRowCount As Integer = mvarFixedRowCount

                thisQM = Nothing
                PrC = Me.QueryMeasures(i).IsNumeric
                For k As Integer = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1
                    Suma = 0
                    c = False
                    PrRow = 0
                    OnlyNumbers = True
                    For iiiip As Integer = FixedRowCount To ThisGrid.Rows.Count - mvarSumRowCount - 1     'prada i redovi tipa All i prazni za koje u nextu očekuje da se tamo upisuje prva vrednost
                        If Not ThisGrid.Rows(iiiip).Visible Then GoTo Iducislucaj
                        thisCell = Nothing
                        thisQM = Nothing
                        If Not ThisGrid.GetUserData(iiiip, k) Is Nothing AndAlso ThisGrid.GetUserData(iiiip, k).GetType Is GetType(Cell) Then
                            thisCell = ThisGrid.GetUserData(iiiip, k)
                        End If
                        ' The lookup arguments do not depend on the row, so thisQM is identical
                        ' for every row of column k.
                        thisQM = GetFastQueryMeasure(ThisGrid, mvarFixedRowCount, k)
                        If Not thisQM Is Nothing Then
                            If thisQM.MeasureName.Equals(Me.QueryMeasures(i).MeasureName) Then
                                c = True
                                PrRow += 1
                                ' A row without a Cell object is still counted in PrRow before
                                ' being skipped. This lowers the AVG result relative to the rows
                                ' that hold values.
                                If thisCell Is Nothing Then Continue For
                                ' 23. May 2005   (izmene zbog odgovora na 275.)
                                If Not thisCell.Value Is Nothing AndAlso Not Microsoft.VisualBasic.IsNumeric(thisCell.Value) Then
                                    c = True
                                    OnlyNumbers = False
                                    GoTo ceoKod
                                End If
                                If thisQM.IsNumeric Then

                                    If Not thisCell.Value Is Nothing AndAlso CDbl(thisCell.Value) <> 0 AndAlso Me.QueryMeasures(i).MeasureTotalSum <> 0 Then
                                        VrednostNumeric = (CDbl(thisCell.Value) - PrvaVrednost)
                                        Suma += VrednostNumeric
                                    End If

                                End If

                            Else
                                ' A column belonging to another measure leaves on its first
                                ' visible row with c False. Its total cell is then restyled
                                ' without a value.
                                GoTo ceoKod

                            End If
                        Else
                            ' When the column has no measure, rows are counted but c stays False,
                            ' so the count is never used.
                            PrRow += 1
                        End If
Iducislucaj:
                    Next
ceoKod:
                    If c Then
                        If TipOperacije = "SUM" Then 'SUM
                            If PrC AndAlso OnlyNumbers Then
                                ThisGrid(mvarRowCount + mvarFixedRowCount, k) = Suma
                            End If
                            SetOnlyCellStyle(ThisGrid, Me.QueryMeasures(i), mvarRowCount + mvarFixedRowCount, k, MyStyle, StringFormat)
                        ElseIf TipOperacije = "AVG" Then 'AVG
                            If Me.QueryMeasures(i).IsNumeric AndAlso OnlyNumbers Then
                                If PrRow > 0 Then
                                    Suma = Suma / PrRow
                                    ThisGrid(mvarRowCount + mvarFixedRowCount, k) = Suma
                                End If
                            End If
                            SetOnlyCellStyle(ThisGrid, Me.QueryMeasures(i), mvarRowCount + mvarFixedRowCount, k, MyStyle, StringFormat)
                        ElseIf TipOperacije = "PSER" Then 'PSER
                            If Me.QueryMeasures(i).IsNumeric AndAlso OnlyNumbers Then
                                ThisGrid(mvarRowCount + mvarFixedRowCount, k) = 1 ' dodaj formating kelije
                                MyStyle.Format = "0.00%"
                            End If
                            ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount, k, MyStyle)
                            If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(mvarRowCount + mvarFixedRowCount).Height Then
                                ThisGrid.Rows(mvarRowCount + mvarFixedRowCount).Height = MyStyle.Font.Height + RowHeightConstant
                            End If
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            ErrorMessage("MeasureInColumnsDataBottom", ex.Message, "Axis - 0")
        End Try
    End Sub

    ''' <summary>
    ''' Clears every cell of the bottom total row from the first right-hand total column to the last
    ''' grid column. It applies MyStyle and grows the row to fit, leaving the corner blank instead
    ''' of holding a grand total.
    ''' </summary>
    Private Sub MeasuresInCOLS_NOTHING_Right_corner(ByRef ThisGrid As C1FlexGrid, _
                                         ByVal MyStyle As CellStyle, _
                                          ByVal StringFormat As String, _
                                          Optional ByVal TipOperacije As String = "SUM")

        For i As Integer = mvarColumnCount + mvarFixedColumnCount To ThisGrid.Cols.Count - 1
            ThisGrid(mvarRowCount + mvarFixedRowCount, i) = Nothing
            ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount, i, MyStyle)
            If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(mvarRowCount + mvarFixedRowCount).Height Then
                ThisGrid.Rows(mvarRowCount + mvarFixedRowCount).Height = MyStyle.Font.Height + RowHeightConstant
            End If

        Next

    End Sub

    ''' <summary>
    ''' Clears the last grid column from the first total row down to the final row, styling each
    ''' cell and growing any row too short for MyStyle's font.
    ''' </summary>
    Private Sub MeasuresInROWS_NOTHING_Right_corner(ByRef ThisGrid As C1FlexGrid, _
                                        ByVal MyStyle As CellStyle, _
                                          ByVal StringFormat As String, _
                                          Optional ByVal TipOperacije As String = "SUM")

        For i As Integer = mvarRowCount + mvarFixedRowCount To ThisGrid.Rows.Count - 1
            ThisGrid(i, ThisGrid.Cols.Count - 1) = Nothing
            ThisGrid.SetCellStyle(i, ThisGrid.Cols.Count - 1, MyStyle)
            If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(i).Height Then
                ThisGrid.Rows(i).Height = MyStyle.Font.Height + RowHeightConstant
            End If

        Next

    End Sub

    ''' <summary>
    ''' Fills the corner cells where the bottom total row meets each right-hand total column, from
    ''' values already present in those columns. It therefore depends on the right-hand totals
    ''' having been written first.
    ''' </summary>
    Private Sub MeasuresInCOLSdataRightCorner(ByRef ThisGrid As C1FlexGrid, _
                                          ByVal MyStyle As CellStyle, _
                                           ByVal StringFormat As String, _
                                           Optional ByVal TipOperacije As String = "SUM")

        Dim perRed As Integer = 0
        Dim perC As Boolean = False
        Dim suma As Double = 0

        'ukupna suma
        Dim ll As Integer = mvarFixedRowCount
        For kk As Integer = mvarColumnCount + mvarFixedColumnCount To ThisGrid.Cols.Count - 1
            suma = 0
            perC = False
            perRed = 0
            For lll As Integer = ll To ThisGrid.Rows.Count - mvarSumRowCount - 1
                If Not ThisGrid.Rows(lll).Visible Then Continue For
                perRed += 1
                ' This reads the cell's display value, not its UserData. An empty cell is treated
                ' as 0, so it counts as numeric and sets perC. Hidden rows are excluded from both
                ' the sum and perRed.
                Dim pom As Object = ThisGrid(lll, kk)
                If pom Is Nothing Then pom = 0
                If CommonRoutines.IsNumericVariant(pom) Then
                    perC = True
                    suma += CDbl(pom)
                End If
            Next
            ' RightCornerStyle receives the sum and a divisor: 1 for SUM, or the visible row count
            ' for AVG. For example, visible values of 10, empty and 5 pass a sum of 15 with a
            ' divisor of 3.
            If TipOperacije = "SUM" Then
                RightCornerStyle(ThisGrid, mvarRowCount + mvarFixedRowCount, kk, MyStyle, perC, suma, 1, StringFormat)
            ElseIf TipOperacije = "AVG" Then
                RightCornerStyle(ThisGrid, mvarRowCount + mvarFixedRowCount, kk, MyStyle, perC, suma, perRed, StringFormat)
            ElseIf TipOperacije = "PSET" Then
                RightCornerStyle(ThisGrid, mvarRowCount + mvarFixedRowCount, kk, MyStyle, perC, 1, 1, TipOperacije)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Writes the header cells above the right-hand total columns, one column per query measure,
    ''' across every fixed row.
    ''' </summary>
    Private Sub MeasuresInCOLSsetFixedRows(ByRef ThisGrid As C1FlexGrid, _
                                 ByVal MyStyle As CellStyle)
        Dim j As Integer = 0
        Dim i As Integer = 0
        For k As Integer = 0 To mvarFixedRowCount - 1
            i = mvarColumnCount + mvarFixedColumnCount
            For b As Integer = 0 To QueryMeasures.Count - 1
                ' Header rows below GridRowSumsNumberCorrection only get styled. For example, with
                ' 3 fixed rows and a correction of 1, rows 1 and 2 receive the caption followed by
                ' " ()" and row 0 stays blank.
                If j >= GridRowSumsNumberCorrection Then ThisGrid(j, i) = QueryMeasures(b).MeasureCaption & " ()"
                ThisGrid.SetCellStyle(j, i, MyStyle)
                If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(j).Height Then ThisGrid.Rows(j).Height = MyStyle.Font.Height + RowHeightConstant
                ' Merging is allowed on each total column, so equal captions stacked in
                ' consecutive fixed rows can be shown as one cell when the grid's merge mode
                ' permits it.
                ThisGrid.Cols(i).AllowMerging = True

                i += 1
            Next
            j += 1
        Next
    End Sub

End Class
End Namespace
