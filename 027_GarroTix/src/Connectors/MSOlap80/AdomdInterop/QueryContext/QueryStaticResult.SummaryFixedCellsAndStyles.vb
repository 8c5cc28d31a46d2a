' Fills the summary edges of a C1FlexGrid result grid and supplies the named cell styles used to
' draw it. The edges are caption cells naming each measure, title cells carrying an operation
' label, blank corner cells, and percent-in-series values computed from the report cells stored as
' grid user data. Every cell writer applies a caller-supplied CellStyle to each cell it touches.
' It also raises that row's height to the font height plus RowHeightConstant when the row is
' shorter, and never lowers it. Cell positions come from the shared counters mvarRowCount,
' mvarFixedRowCount, mvarColumnCount, mvarFixedColumnCount, mvarSumRowCount and
' mvarSumColumnCount, so the grid must already be sized with its summary rows and columns before
' any of these methods run. The style functions fetch a style by name from the grid and build it
' only when the lookup yields Nothing, so the first configuration of a name is the one every later
' call reuses.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CubeStructures
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements ITableResult


#Region "  PRIVATE VARIABLES WHICH ARE CONSTANTLY CHANGING  "


#End Region


#Region "MeasuresInROWS"

#Region "  MeasuresInCOLsSetFixedRows  "
    ''' <summary>
    ''' Writes one caption per measure into the summary columns that begin right after the data
    ''' columns, at index mvarColumnCount + mvarFixedColumnCount, repeating the block in every fixed
    ''' row. For example, with 2 fixed rows, 3 measures, 10 data columns and 1 fixed column, columns
    ''' 11 to 13 of rows 0 and 1 are styled. RowIndex advances once per outer pass, so it always
    ''' equals fixedRow.
    ''' </summary>
    Private Sub MeasuresInCOLSsetFixedRows(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                  ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle)

        Dim ColIndex As Integer
        Dim RowIndex As Integer = 0
        ColIndex = 0
        RowIndex = 0
        Try
            For fixedRow As Integer = 0 To mvarFixedRowCount - 1
                ' Reset for every fixed row so that each header row restarts at the first summary
                ' column rather than continuing to the right of the previous row.
                ColIndex = mvarColumnCount + mvarFixedColumnCount


                For i As Integer = 0 To Me.QueryMeasures.Count - 1
                    ' Rows above GridRowSumsNumberCorrection receive style and height but no
                    ' caption text.
                    If RowIndex >= GridRowSumsNumberCorrection Then

                        ThisGrid.Item(RowIndex, ColIndex) = Me.QueryMeasures(i).MeasureCaption & " ()"
                    End If
                    ThisGrid.SetCellStyle(RowIndex, ColIndex, MyStyle)
                    ' The height only ever grows, so a taller style applied earlier to the same
                    ' row is kept.
                    If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(RowIndex).Height Then
                        ThisGrid.Rows.Item(RowIndex).Height = MyStyle.Font.Height + RowHeightConstant
                    End If

                    ' Marks each summary column as mergeable, so equal captions stacked in the
                    ' fixed rows can be joined by the grid's merging.
                    ThisGrid.Cols(ColIndex).AllowMerging = True

                    ColIndex += 1

                Next

                RowIndex += 1
            Next
        Catch ex As Exception
            ' Any failure stops the remaining header cells and reports through a message box
            ' without rethrowing.
            MessageBox.Show("Measure In COLs Set Fixed Rows Static", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

#End Region


#Region " MeasuresInCOLsSetFixedCols "

    ''' <summary>
    ''' Works on the grid's last row, which is the bottom summary row, and fills its fixed (header)
    ''' columns. Columns before GridColumnNumberCorrection are handled by the first loop; the rest
    ''' of the fixed columns are labelled with MyTitleOperation.
    ''' </summary>
    Private Sub MeasuresInCOLSsetFixedCols(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                  ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, _
                                  ByVal MyTitleOperation As String)

        Dim ColIndex As Integer
        Dim RowIndex As Integer = 0
        ColIndex = 0
        Try
            Dim FirstCol As Integer = GridColumnNumberCorrection
            RowIndex = ThisGrid.Rows.Count - 1

            ' emptyCol stays below FirstCol, which equals GridColumnNumberCorrection, so the text
            ' assignment inside this loop is not reached and these columns receive style and
            ' height only.
            For emptyCol As Integer = 0 To FirstCol - 1

                If emptyCol >= GridColumnNumberCorrection Then
                    ThisGrid.Item(RowIndex, emptyCol) = ""
                End If
                ThisGrid.SetCellStyle(RowIndex, emptyCol, MyStyle)

                If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(RowIndex).Height Then
                    ThisGrid.Rows.Item(RowIndex).Height = MyStyle.Font.Height + RowHeightConstant
                End If

            Next

            ' When FirstCol is not below mvarFixedColumnCount this loop does nothing, and the row
            ' keeps only the styling from the first loop.
            For fixedCol As Integer = FirstCol To mvarFixedColumnCount - 1

                ThisGrid.Item(RowIndex, fixedCol) = MyTitleOperation
                ThisGrid.SetCellStyle(RowIndex, fixedCol, MyStyle)

                If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(RowIndex).Height Then
                    ThisGrid.Rows.Item(RowIndex).Height = MyStyle.Font.Height + RowHeightConstant
                End If


            Next

            ' Marking the row mergeable lets the repeated title across the fixed columns be drawn
            ' as one cell.
            ThisGrid.Rows(RowIndex).AllowMerging = True

        Catch ex As Exception
            ' On an exception the remaining cells are skipped and the failure is passed to
            ' ErrorMessage with the method name and exception text.
            ErrorMessage("MeasuresinCOLSSetFixedCols", ex.Message, " ")
        End Try

    End Sub

#End Region

#Region "MeasuresInROWS"

    ''' <summary>
    ''' Mirror of the bottom-title method for the grid's last column: every fixed row at or past
    ''' GridRowSumsNumberCorrection is labelled with MyTitleOperation, and earlier rows are only
    ''' styled. There is no Try block, so exceptions reach the caller.
    ''' </summary>
    Private Sub MeasuresInROWSsetFixedRows(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                  ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, _
                                  ByVal MyTitleOperation As String)


        Dim ColIndex As Integer
        Dim RowIndex As Integer = 0
        ColIndex = 0

        ColIndex = ThisGrid.Cols.Count - 1
        For fixedRow As Integer = 0 To mvarFixedRowCount - 1

            If fixedRow >= GridRowSumsNumberCorrection Then
                ThisGrid.Item(fixedRow, ColIndex) = MyTitleOperation
            End If

            ThisGrid.SetCellStyle(fixedRow, ColIndex, MyStyle)

            If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(fixedRow).Height Then
                ThisGrid.Rows.Item(fixedRow).Height = MyStyle.Font.Height + RowHeightConstant
            End If

        Next
        ' Marking the column mergeable lets the repeated title down the fixed rows join into one
        ' cell.
        ThisGrid.Cols(ColIndex).AllowMerging = True

    End Sub

    ''' <summary>
    ''' Adds one summary row per measure directly below the data rows, starting at mvarRowCount +
    ''' mvarFixedRowCount. For example, 20 data rows, 2 fixed rows and 2 measures give rows 22 and
    ''' 23. Each row's fixed columns from GridColumnSumsNumberCorrection onward get that measure's
    ''' caption.
    ''' </summary>
    Private Sub MeasuresInROWSsetFIXEDCols(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                      ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle)

        Dim ColIndex As Integer
        Dim RowIndex As Integer = 0
        ColIndex = 0

        RowIndex = mvarRowCount + mvarFixedRowCount
        For MeasureCount As Integer = 0 To Me.QueryMeasures.Count - 1
            For fixedCol As Integer = 0 To mvarFixedColumnCount - 1

                If fixedCol >= GridColumnSumsNumberCorrection Then
                    ThisGrid.Item(RowIndex, fixedCol) = Me.QueryMeasures(MeasureCount).MeasureCaption & " ()"
                End If


                ThisGrid.SetCellStyle(RowIndex, fixedCol, MyStyle)
                If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(RowIndex).Height Then
                    ThisGrid.Rows.Item(RowIndex).Height = MyStyle.Font.Height + RowHeightConstant
                End If
            Next

            ' Each measure row is made mergeable so its caption, repeated across the fixed
            ' columns, can be joined.
            ThisGrid.Rows(RowIndex).AllowMerging = True

            RowIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' Blanks and styles the cells where the first summary row crosses the summary columns, from
    ''' the first summary column through the grid's last column.
    ''' </summary>
    Private Sub MeasuresInCOLS_NOTHING_Right_corner( _
        ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                              ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, _
                                              ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")

        For i As Integer = mvarColumnCount + mvarFixedColumnCount To ThisGrid.Cols.Count - 1

            ThisGrid.Item(mvarRowCount + mvarFixedRowCount, i) = ""
            ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount, i, MyStyle)
            If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(mvarRowCount + mvarFixedRowCount).Height Then
                ThisGrid.Rows.Item(mvarRowCount + mvarFixedRowCount).Height = MyStyle.Font.Height + RowHeightConstant
            End If
        Next
    End Sub
    ''' <summary>
    ''' Blanks and styles the grid's last column from the first summary row down to the last row,
    ''' clearing the corner where the summary rows meet the right-hand summary column.
    ''' </summary>
    Private Sub MeasuresInROWS_NOTHING_Right_corner( _
    ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                          ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, _
                                          ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")

        For i As Integer = mvarRowCount + mvarFixedRowCount To ThisGrid.Rows.Count - 1

            ThisGrid.Item(i, ThisGrid.Cols.Count - 1) = ""
            ThisGrid.SetCellStyle(i, ThisGrid.Cols.Count - 1, MyStyle)
            If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(i).Height Then ThisGrid.Rows.Item(i).Height = MyStyle.Font.Height + RowHeightConstant

        Next

    End Sub
#End Region

#Region "RPS"

    ''' <summary>
    ''' For each measure, writes the share of its total into that measure's summary row below the
    ''' data. It scans every data column, between the fixed columns and the trailing sum columns,
    ''' and every data row below the fixed rows. It sums the numeric, non-null report cells whose
    ''' measure name matches. If cells summing to 50 match and MeasureTotalSum is 200, the result is
    ''' 0.25, shown as 25.00%.
    ''' </summary>
    Private Sub MeasuresInROWS_PercentInSeries_dataBottom( _
        ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                          ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, _
                                          ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim eempty As Boolean = False
        Dim sum As Double = 0.0
        Dim counter As Integer = 0
        Dim startRow As Integer = Me.mvarFixedRowCount
        ' The Try sits inside the measure loop, so an exception only abandons the remaining
        ' columns of the current measure; the next measure is still processed.
        For MyMeas As Integer = 0 To Me.QueryMeasures.Count - 1
            Try

                For l As Integer = Me.mvarFixedColumnCount To ThisGrid.Cols.Count - Me.mvarSumColumnCount - 1
                    ' The accumulators are reset for each column, so every percentage covers a
                    ' single column.
                    sum = 0
                    eempty = False
                    counter = 0
                    For k As Integer = startRow To ThisGrid.Rows.Count - Me.mvarSumRowCount - 1


                        Dim MySQR As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell = Nothing

                        Dim op As QueryMeasure = Nothing

                        ' The exact-type test means only cells whose user data is precisely a
                        ' QueryStaticReportCell take part; anything else leaves MySQR as Nothing
                        ' and the cell is ignored.
                        If Not ThisGrid.GetUserData(k, l) Is Nothing AndAlso ThisGrid.GetUserData(k, l).GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell) Then
                            MySQR = ThisGrid.GetUserData(k, l)
                        End If
                        ' The measure lookup is only attempted for report cells, so a cell without
                        ' one can never match below.
                        If Not MySQR Is Nothing Then op = GetFastQueryMeasure(ThisGrid, k, l)


                        If Not (op Is Nothing) AndAlso op.MeasureName.Equals(Me.QueryMeasures(MyMeas).MeasureName) Then
                            ' A cell counts as present once its measure matches, even when null or
                            ' non-numeric, so the percent cell is still styled for that column.
                            eempty = True
                            counter = counter + 1

                            If op.IsNumeric AndAlso Not MySQR.CellIsNull Then

                                ' A value that cannot be converted to Double throws here and is
                                ' caught by the per-measure handler.
                                Dim cellValue As Double = CDbl(MySQR.CellValue)
                                sum += cellValue

                            End If

                        End If

                    Next
                    If eempty Then
                        If Me.QueryMeasures(MyMeas).IsNumeric Then
                            ' With a zero total no value is written, avoiding a division by zero,
                            ' but the cell is still given the percent style below.
                            If Me.QueryMeasures(MyMeas).MeasureTotalSum <> 0 Then
                                ThisGrid.Item(mvarRowCount + mvarFixedRowCount + MyMeas, l) = _
                                sum / Me.QueryMeasures(MyMeas).MeasureTotalSum
                            End If
                        End If
                        ' Setting Format changes the passed-in style object itself, so every cell
                        ' that uses this style takes the percent format, not just this one.
                        MyStyle.Format = "0.00%"
                        ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount + MyMeas, l, MyStyle)
                        If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(mvarRowCount + mvarFixedRowCount + MyMeas).Height Then
                            ThisGrid.Rows.Item(mvarRowCount + mvarFixedRowCount + MyMeas).Height = MyStyle.Font.Height + RowHeightConstant
                        End If
                    End If

                Next
            Catch ex As Exception
                MessageBox.Show("2")
            End Try


        Next
    End Sub

    ''' <summary>
    ''' Fills the first summary column, at mvarColumnCount + mvarFixedColumnCount, of every data row
    ''' with 1. With the percent format this reads 100.00%, a row's share of its own series. The
    ''' same 1 is stored as user data as well as display value.
    ''' </summary>
    Private Sub MeasuresInROWS_PercentInSeries_dataRight( _
                 ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                      ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, _
                      ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")

        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim startRow As Integer = mvarFixedRowCount
        Try
            For i = startRow To ThisGrid.Rows.Count - mvarSumRowCount - 1


                ' Rows run from mvarFixedRowCount up to, but not including, the trailing
                ' mvarSumRowCount sum rows.
                ThisGrid.Item(i, mvarColumnCount + mvarFixedColumnCount) = 1
                ThisGrid.SetUserData(i, mvarColumnCount + mvarFixedColumnCount, 1)
                MyStyle.Format = "0.00%"
                ThisGrid.SetCellStyle(i, mvarColumnCount + mvarFixedColumnCount, MyStyle)


                If MyStyle.Font.Height + RowHeightConstant > ThisGrid.Rows(i).Height Then
                    ThisGrid.Rows.Item(i).Height = MyStyle.Font.Height + RowHeightConstant
                End If

            Next
        Catch ex As Exception
            ErrorMessage("MesuresInROws PercentInSet DataRight", ex.Message, "Axis 1")

        End Try


    End Sub

#End Region

#End Region

#Region "  STYLES FOR GRID  "

    ''' <summary>
    ''' Returns the named style for data cells, creating it on first use as a regular font, black on
    ''' white, right-aligned, with a border colour of SystemColors.Control. An existing style of
    ''' that name is returned as it stands, even if it was set up differently.
    ''' </summary>
    Private Function StyleData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                    ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle


        If Not MyGridControl.Styles(StyleName) Is Nothing Then
            Return MyGridControl.Styles(StyleName)
        Else

            StyleData = MyGridControl.Styles.Add(StyleName)
            StyleData.Font = New Font(MyGridControl.Font, FontStyle.Regular)
            StyleData.BackColor = Color.White
            StyleData.ForeColor = Color.Black
            StyleData.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            StyleData.Border.Color = System.Drawing.SystemColors.Control

        End If


    End Function
    ''' <summary>
    ''' Style for fixed header rows: regular font, white on SteelBlue, centred. It is created only
    ''' if the name is not yet registered.
    ''' </summary>
    Private Function StyleFixedRow(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                              ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle

        If Not MyGridControl.Styles(StyleName) Is Nothing Then
            Return MyGridControl.Styles(StyleName)
        Else
            StyleFixedRow = MyGridControl.Styles.Add(StyleName)
            StyleFixedRow.Font = New Font(MyGridControl.Font, FontStyle.Regular)
            StyleFixedRow.BackColor = Color.SteelBlue
            StyleFixedRow.ForeColor = Color.White
            StyleFixedRow.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        End If

    End Function

    ''' <summary>
    ''' Same colours as the fixed-row style but left-aligned, suited to row labels in the fixed
    ''' columns.
    ''' </summary>
    Private Function StyleFixedCol(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                             ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle

        If Not MyGridControl.Styles(StyleName) Is Nothing Then
            Return MyGridControl.Styles(StyleName)
        Else
            StyleFixedCol = MyGridControl.Styles.Add(StyleName)
            StyleFixedCol.Font = New Font(MyGridControl.Font, FontStyle.Regular)
            StyleFixedCol.BackColor = Color.SteelBlue
            StyleFixedCol.ForeColor = Color.White
            StyleFixedCol.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
        End If

    End Function
    ''' <summary>
    ''' Bold black on LightYellow, right-aligned, which marks bottom summary values apart from plain
    ''' data cells.
    ''' </summary>
    Private Function StyleBottom(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                           ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle

        If Not MyGridControl.Styles(StyleName) Is Nothing Then
            Return MyGridControl.Styles(StyleName)
        Else
            StyleBottom = MyGridControl.Styles.Add(StyleName)
            StyleBottom.Font = New Font(MyGridControl.Font, FontStyle.Bold)
            StyleBottom.BackColor = Color.LightYellow
            StyleBottom.ForeColor = Color.Black
            StyleBottom.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
        End If

    End Function
    ''' <summary>
    ''' Same settings as the bottom style; it is kept under its own name, so the right-hand summary
    ''' cells can be restyled separately.
    ''' </summary>
    Private Function StyleRight(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                              ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle

        If Not MyGridControl.Styles(StyleName) Is Nothing Then
            Return MyGridControl.Styles(StyleName)
        Else
            StyleRight = MyGridControl.Styles.Add(StyleName)
            StyleRight.Font = New Font(MyGridControl.Font, FontStyle.Bold)
            StyleRight.BackColor = Color.LightYellow
            StyleRight.ForeColor = Color.Black
            StyleRight.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
        End If

    End Function

    ''' <summary>
    ''' Bold white on SteelBlue, right-aligned, which sets the corner where the bottom and right
    ''' summaries meet apart from both.
    ''' </summary>
    Private Function StyleRightBottom(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                               ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle

        If Not MyGridControl.Styles(StyleName) Is Nothing Then
            Return MyGridControl.Styles(StyleName)
        Else

            StyleRightBottom = MyGridControl.Styles.Add(StyleName)
            StyleRightBottom.Font = New Font(MyGridControl.Font, FontStyle.Bold)
            StyleRightBottom.BackColor = Color.SteelBlue
            StyleRightBottom.ForeColor = Color.White
            StyleRightBottom.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter

        End If


    End Function


    ''' <summary>
    ''' Like the fixed-row style but with word wrap on and no trimming, so long captions wrap onto
    ''' more lines instead of being cut off.
    ''' </summary>
    Private Function StyleFixedExtraCol(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                        ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle


        If Not MyGridControl.Styles(StyleName) Is Nothing Then
            Return MyGridControl.Styles(StyleName)
        Else
            StyleFixedExtraCol = MyGridControl.Styles.Add(StyleName)
            StyleFixedExtraCol.Font = New Font(MyGridControl.Font, FontStyle.Regular)
            StyleFixedExtraCol.BackColor = Color.SteelBlue
            StyleFixedExtraCol.ForeColor = Color.White
            StyleFixedExtraCol.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            StyleFixedExtraCol.Trimming = StringTrimming.None
            StyleFixedExtraCol.WordWrap = True
        End If



    End Function

    ''' <summary>
    ''' Centred white on SteelBlue with a regular font, with no wrapping settings, unlike the
    ''' extra-column style.
    ''' </summary>
    Private Function StyleFixedExtraRow(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                        ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle


        If Not MyGridControl.Styles(StyleName) Is Nothing Then
            Return MyGridControl.Styles(StyleName)
        Else

            StyleFixedExtraRow = MyGridControl.Styles.Add(StyleName)
            StyleFixedExtraRow.Font = New Font(MyGridControl.Font, FontStyle.Regular)
            StyleFixedExtraRow.BackColor = Color.SteelBlue
            StyleFixedExtraRow.ForeColor = Color.White
            StyleFixedExtraRow.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
        End If


    End Function


#End Region

End Class
End Namespace
