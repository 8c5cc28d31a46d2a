' Fills mini-graph renderers with values read from the merged cells of a static cube report grid,
' then aligns their scales per measure. MiniGraph_DataLoad first walks each renderer in turn. It
' applies optional key=value overrides from the additional configuration tables and finds the
' renderer's merged range in GridQueryControl. From that range it writes ValuesY, labels,
' per-series statistics and renderer_max/renderer_min into the renderer configuration. Summed
' (spline) and stacked renderers also record a per-measure maximum in a sorted list, which a
' second pass over the query measures reads back to write abs_min, abs_max, min_graf_value and
' max_graf_value for the renderers of each measure, so the first pass must be complete before the
' second starts.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.MiniGraph

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportTableSource
    Inherits CubePlayerStaticReportBaseSource


    ''' <summary>
    ''' Two passes share one list. The first turns grid cells into renderer data and per-renderer
    ''' extremes. The second groups renderers by their configuration key "measure" and sets axis
    ''' limits from those extremes. An exception in the first pass ends the method before the second
    ''' pass begins. Exceptions in the second pass are shown in message boxes, and the loops carry
    ''' on with the next renderer or measure, depending on which catch is hit.
    ''' </summary>
    Sub MiniGraph_DataLoad(ByRef renderersToFill As IList(Of IGraphRenderer))

        ' Working extremes for the current renderer, seeded from the query measure's min and max,
        ' changed per graph type, and reused in the second pass for each renderer's own scale.
        Dim measureMinValue As Double
        Dim measureMaxValue As Double
        Dim pRowCntr As Integer
        Dim pColCntr As Integer
        Dim pCurrentDataCellRowStart As Integer = 0
        Dim pCurrentDataCellColStart As Integer = 0
        Dim pStringArraySeries As String(,)
        Dim pStringArrayLegend As String()
        Dim pCurrentRow As Integer
        Dim pCurrentCol As Integer
        Dim pCurrMGNo As Integer = 0
        Dim pMGCount As Integer = renderersToFill.Count + 1
        Dim pIsBar As Boolean = False
        Dim pProgressText As Object
        Dim pDoAverage As Boolean = False
        Dim pGrid As C1.Win.C1FlexGrid.C1FlexGrid = Me.GridQueryControl
        ' Largest measureMaxValue seen per measure name, filled only by summed (spline) and
        ' stacked renderers in the first pass. In the second pass, whether a measure is listed
        ' here decides if its scale comes from renderer values or from the query measure itself.
        Dim pCurrentMeasureAbsoluteMax As New SortedList(Of String, Double)
        Dim pRendererAbsMax As Double = 0.0
        Dim pRendererAbsMin As Double = 0.0
        Dim pCurrentMeasureAbsoluteMin As Double = 0.0
        Dim pCalculatedValue As Double = 0.0
        Dim pRendererValueForCurrentEntry As Double = 0.0
        Dim pFirstEntry As Boolean = True

        Try

            Me.OnPropertyChanged(PropertyEnum.StatusInformation, My.Resources.CubePlayerLocalization.Z0029_PREPARING_MG_VALUES)

            Dim pSourceCfg As String = ""
            Dim pSourceCfgLine As String = ""
            Dim pAdditionalCfg As String = ""

            For Each r As GarroTix.MiniGraph.IGraphRenderer In renderersToFill

                ' The first coordinate anchors the renderer: its row number and column name form
                ' the default key "row;column", so row 5 in a column named Sales gives "5;Sales".
                Dim tRow As String = r.Configuration.Coordinates(0).Row.ToString
                Dim tCol As String = r.Configuration.Coordinates(0).ColName.ToString

                pSourceCfg = tRow & ";" & tCol

                ' With additional mini-graph configuration, the grid row is turned into a data-row
                ' number by subtracting the fixed rows (row 5 with 2 fixed rows gives 3). The key
                ' "3;column" is then translated through RenderAdditionalCfgCompensation into the
                ' key used by RenderAdditionalCfg. An untranslated key becomes "-1", which matches
                ' only if RenderAdditionalCfg holds that exact key.
                If Me.IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveAddMGconfig") = True Then

                    Dim tNumber As Integer = CInt(tRow) - Me.GridQueryControl.Rows.Fixed

                    pSourceCfgLine = tNumber.ToString & ";" & tCol

                    If RenderAdditionalCfgCompensation.ContainsKey(pSourceCfgLine) Then
                        pSourceCfg = RenderAdditionalCfgCompensation(pSourceCfgLine)
                    Else
                        pSourceCfg = "-1"
                    End If

                    If RenderAdditionalCfg.ContainsKey(pSourceCfg) Then

                        pAdditionalCfg = RenderAdditionalCfg.Item(pSourceCfg)
                        Dim tImportantArrayEntry As String = ""
                        ' The stored text is a semicolon list of key=value pairs. Text without any
                        ' semicolon splits into one element and is ignored entirely. A pair whose
                        ' split on '=' does not give exactly two parts (no '=' or more than one)
                        ' is skipped.
                        Dim tSplittedAddCfg As String() = Split(pAdditionalCfg, ";")
                        Dim tSplittedStringEntry As String()
                        If tSplittedAddCfg.Length > 1 Then

                            For Each tImportantArrayEntry In tSplittedAddCfg
                                tSplittedStringEntry = Split(tImportantArrayEntry, "=")
                                If tSplittedStringEntry.Length = 2 Then

                                    ' Values are typed by rule, with TRUE/FALSE checked before the
                                    ' key, so any key holding exactly TRUE or FALSE becomes a
                                    ' Boolean. The four colour keys become Integer, the font size
                                    ' and rotation keys Decimal, and everything else String.
                                    ' "Max_color=255;Xrotation=45" stores 255 as Integer and 45 as
                                    ' Decimal. Matching is case-sensitive, so "true" stays a
                                    ' String. A non-numeric colour or size throws, which the
                                    ' outermost catch turns into the end of the whole method.
                                    If tSplittedStringEntry(1) = "TRUE" Or tSplittedStringEntry(1) = "FALSE" Then

                                        r.Configuration.SetValue(tSplittedStringEntry(0), CType(CBool(tSplittedStringEntry(1)), Boolean))

                                    ElseIf tSplittedStringEntry(0) = "singleseriecolor" Or tSplittedStringEntry(0) = "Negative_color" Or
                                        tSplittedStringEntry(0) = "Max_color" Or tSplittedStringEntry(0) = "Min_color" Then

                                        r.Configuration.SetValue(tSplittedStringEntry(0), CType(tSplittedStringEntry(1), Integer))

                                    ElseIf tSplittedStringEntry(0) = "XFontSize" Or tSplittedStringEntry(0) = "YfontSize" Or
                                        tSplittedStringEntry(0) = "Xrotation" Or tSplittedStringEntry(0) = "Yrotation" Then

                                        r.Configuration.SetValue(tSplittedStringEntry(0), CType(tSplittedStringEntry(1), Decimal))

                                    ElseIf tSplittedStringEntry(0) = "TYPE" Then
                                        r.Configuration.SetValue(tSplittedStringEntry(0), CType(tSplittedStringEntry(1), String))
                                    Else

                                        r.Configuration.SetValue(tSplittedStringEntry(0), CType(tSplittedStringEntry(1), String))

                                    End If
                                End If
                            Next
                        End If
                    End If

                End If

                ' These variables live for the whole method, so each renderer starts from zero
                ' here. pDoAverage must be False before the type tests below, because the stacked
                ' branch tests it too.
                pRendererAbsMax = 0.0
                pRendererAbsMin = 0.0
                pCurrentMeasureAbsoluteMin = 0.0
                pCalculatedValue = 0.0
                pRendererValueForCurrentEntry = 0.0
                pIsBar = False
                pCurrMGNo = pCurrMGNo + 1
                pDoAverage = False
                pProgressText = String.Format("!{0};{1};" & My.Resources.CubePlayerLocalization.Z0029_PREPARING_MG_VALUES & " {0}/{1}.", pCurrMGNo, pMGCount)
                Dim tMeasureName As String
                Dim tGraphType As String
                Dim tMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure

                ' The measure is looked up by the name in the renderer configuration. A
                ' non-numeric measure skips the renderer before any value or scale key is written,
                ' and the second pass excludes that measure as well.
                tGraphType = r.Configuration.GetValue(Of String)("cp_graph_type")
                tMeasure = Me.QueryStaticResult.QueryMeasures.Item(r.Configuration.GetValue(Of String)("measure"))

                If tMeasure.IsNumeric = False Then
                    Continue For
                End If

                tMeasureName = tMeasure.MeasureName
                measureMaxValue = tMeasure.MeasureMaxValue
                measureMinValue = tMeasure.MeasureMinValue

                ' Chooses the reading mode. pIsBar is set for graph type bar_horizontal whenever
                ' rows are merged, whatever the column merge, and for Bar type only when rows and
                ' columns are both merged. Spline switches to summing and zeroes the extremes, so
                ' the running maximum starts from 0 instead of the measure's maximum. The branches
                ' are exclusive, so a stacked bar_horizontal or Bar renderer keeps the measure's
                ' min and max.
                If tGraphType = "bar_horizontal" Then
                    If (r.Configuration.MergeColumns = False AndAlso r.Configuration.MergeRows = True) Or (r.Configuration.MergeColumns = True AndAlso r.Configuration.MergeRows = True) Then
                        pIsBar = True
                    End If
                ElseIf r.Configuration.MiniGraphType = MiniGraphType.Bar Then
                    If r.Configuration.MergeColumns = True AndAlso r.Configuration.MergeRows = True Then
                        pIsBar = True
                    End If
                    'ugly reset in the following fast hack - reset the max and min value of the charttypes which may produce problems when the max values have to be calculated 'on the fly' (ref. to bat-code)
                ElseIf r.Configuration.MiniGraphType = MiniGraphType.Spline Then
                    pDoAverage = True
                    measureMaxValue = 0.0
                    measureMinValue = 0.0
                ElseIf pDoAverage = True OrElse r.Configuration.Stacked = True Then
                    measureMaxValue = 0.0
                    measureMinValue = 0.0
                End If

                Dim pDataCell As C1.Win.C1FlexGrid.CellRange
                pCurrentDataCellColStart = 0
                pCurrentDataCellRowStart = 0

                ' The grid column is found by name. The merged range around the anchor cell gives
                ' the rectangle of data to read, so the result depends on the grid's merge state
                ' at call time.
                pCurrentRow = r.Configuration.Coordinates(0).Row
                pCurrentCol = pGrid.Cols.Item(r.Configuration.Coordinates.Item(0).ColName).Index

                pDataCell = pGrid.GetMergedRange(pCurrentRow, pCurrentCol)

                Dim pRenderCellValue As Double
                Dim pRowIndex As Integer
                Dim pColIndex As Integer
                Dim pRowCnt As Integer
                Dim pColCnt As Integer

                ' Counts are inclusive upper bounds (span minus one): a range over rows 4 to 6
                ' gives pRowCnt 2 and three iterations. In bar mode the vertical span becomes the
                ' column count of one series, so three merged rows give a 1 by 3 ValuesY.
                If pDoAverage Then

                    pRowCnt = pDataCell.BottomRow - pDataCell.TopRow
                    pColCnt = pDataCell.RightCol - pDataCell.LeftCol

                ElseIf pIsBar Then

                    pRowCnt = 0
                    pColCnt = pDataCell.BottomRow - pDataCell.TopRow

                Else

                    pRowCnt = pDataCell.BottomRow - pDataCell.TopRow
                    pColCnt = pDataCell.RightCol - pDataCell.LeftCol

                End If

                pRowIndex = pDataCell.TopRow
                pColIndex = pDataCell.LeftCol
                pRenderCellValue = 0.0

                ' Summing mode collapses the whole rectangle into ValuesY(0,0): a 2 by 2 range
                ' holding 1, 2, 3 and 4 gives 10. Grid entries whose user data is not a
                ' QueryStaticReportCell add nothing. renderer_max and renderer_min both receive
                ' that total. measureMaxValue, zeroed earlier, becomes the total when that is
                ' positive and otherwise stays 0.
                If pDoAverage Then

                    r.Configuration.ValuesY = New Double(0, 0) {}
                    pColCntr = 0
                    pFirstEntry = True
                    For pRowCntr = 0 To pRowCnt

                        pColIndex = pDataCell.LeftCol

                        For pColCntr = 0 To pColCnt

                            Dim tCurrentUserData = pGrid.GetUserData(pRowIndex, pColIndex)

                            If TypeOf tCurrentUserData Is QueryStaticReportCell Then

                                pRendererValueForCurrentEntry = CDbl(CType(tCurrentUserData, QueryStaticReportCell).CellValue)
                                pRenderCellValue = pRenderCellValue + pRendererValueForCurrentEntry

                            End If

                            pColIndex = pColIndex + 1

                        Next

                        pRowIndex = pRowIndex + 1

                    Next

                    If measureMaxValue < pRenderCellValue Then
                        measureMaxValue = pRenderCellValue
                    End If

                    r.Configuration.ValuesY(0, 0) = pRenderCellValue
                    r.Configuration.SetValue("renderer_max", pRenderCellValue)
                    r.Configuration.SetValue("renderer_min", pRenderCellValue)

                Else

                    ' Bar mode walks down the range's left column only, since pColIndex stays at
                    ' LeftCol, and puts row i's value into ValuesY(0, i). The array starts at
                    ' zero, so += acts as a plain store. renderer_max and renderer_min both
                    ' receive the last value read, or 0 when no report cell was found.
                    If pIsBar Then

                        r.Configuration.ValuesY = New Double(pRowCnt, pColCnt) {}
                        pColCntr = 0

                        For pRowIndex = pDataCell.TopRow To pDataCell.BottomRow

                            Dim tCurrentUserData = pGrid.GetUserData(pRowIndex, pColIndex)

                            If TypeOf tCurrentUserData Is QueryStaticReportCell Then

                                pRenderCellValue = CDbl(CType(tCurrentUserData, QueryStaticReportCell).CellValue)
                                r.Configuration.ValuesY(0, pColCntr) += pRenderCellValue

                            End If

                            pColCntr = pColCntr + 1

                        Next

                        r.Configuration.SetValue("renderer_max", pRenderCellValue)
                        r.Configuration.SetValue("renderer_min", pRenderCellValue)

                    Else

                        ' General mode sizes ValuesY as rows by columns, with one series label per
                        ' cell in pStringArraySeries and one legend label per row. pAbsMax adds up
                        ' every cell in the range. The top row is kept in pRowIndex_Referance so
                        ' the stacked pass can walk the range again.
                        r.Configuration.ValuesY = New Double(pRowCnt, pColCnt) {}
                        pStringArraySeries = New String(pRowCnt, pColCnt) {} '1st Dim - Category / 2nd Dim - Series
                        pStringArrayLegend = New String(pRowCnt) {}
                        Dim pIsStacked As Boolean = False
                        If r.Configuration.Stacked = True Then
                            pIsStacked = True
                        End If
                        Dim pRowIndex_Referance = pRowIndex
                        Dim pColIndex_Referance = pColIndex
                        Dim pAbsMax As Double = 0

                        For pRowCntr = 0 To pRowCnt
                            pColIndex = pDataCell.LeftCol
                            pStringArrayLegend(pRowCntr) = String.Empty
                            Dim pNextColToCheck As Integer = 0
                            Dim pRowSum As Double = 0.0

                            ' Legend captions come from the fixed columns of the same grid row.
                            ' When there is more than one fixed column, the first one is left out.
                            If FixedColumnCount > 1 Then
                                pNextColToCheck = 1
                            End If

                            Try

                                ' set series legend values
                                For pColKeyCnt = pNextColToCheck To FixedColumnCount - 1

                                    Dim tCurrentUserData = pGrid.GetUserData(pRowIndex, pColKeyCnt)

                                    If TypeOf tCurrentUserData Is QueryStaticReportMember Then

                                        pStringArrayLegend(pRowCntr) += CType(tCurrentUserData, QueryStaticReportMember).MemberCaption & " | "

                                    End If


                                Next
                                ' Captions are joined with " | " and the trailing three characters
                                ' are cut, so "A | B | " becomes "A | B". Text shorter than three
                                ' characters becomes empty. Any exception here is swallowed and
                                ' leaves that row's legend as built so far.
                                If (Len(pStringArrayLegend(pRowCntr)) - 3) < 0 Then
                                    pStringArrayLegend(pRowCntr) = pStringArrayLegend(pRowCntr).Substring(0, 0)
                                Else
                                    pStringArrayLegend(pRowCntr) = pStringArrayLegend(pRowCntr).Substring(0, Len(pStringArrayLegend(pRowCntr)) - 3)
                                End If
                            Catch ex As Exception

                            End Try


                            'calculations for min, max and average
                            Dim pRowMax As Double = 0.0
                            ' Row extremes are seeded by column 0 and replaced only by a strictly
                            ' larger or smaller value, so ties keep the earliest column index. If
                            ' column 0 holds no report cell, the seed stays 0 and later cells are
                            ' compared against 0.
                            Dim pRowMin As Double = 0.0
                            Dim pRowMaxIndex As Integer = 0
                            Dim pRowMinIndex As Integer = 0

                            ' pColIndex was reset to LeftCol for this row, and pRowIndex advances
                            ' once per row, so ValuesY(pRowCntr, pColCntr) mirrors the grid
                            ' rectangle cell by cell.
                            For pColCntr = 0 To pColCnt

                                Dim tCurrentUserData = pGrid.GetUserData(pRowIndex, pColIndex)

                                If TypeOf tCurrentUserData Is QueryStaticReportCell Then

                                    pRenderCellValue = CDbl(CType(tCurrentUserData, QueryStaticReportCell).CellValue)
                                    r.Configuration.ValuesY(pRowCntr, pColCntr) = pRenderCellValue
                                    pStringArraySeries(pRowCntr, pColCntr) = String.Empty
                                    pRowSum = pRowSum + pRenderCellValue
                                    pAbsMax = pAbsMax + pRenderCellValue

                                    If pColCntr = 0 Then
                                        pRowMax = pRenderCellValue
                                        pRowMin = pRenderCellValue
                                    Else

                                        If pRenderCellValue > pRowMax Then
                                            pRowMax = pRenderCellValue
                                            pRowMaxIndex = pColCntr
                                        End If

                                        If pRenderCellValue < pRowMin Then
                                            pRowMin = pRenderCellValue
                                            pRowMinIndex = pColCntr
                                        End If

                                    End If

                                    ' A cell's series label joins the member captions of the fixed
                                    ' header rows above its column, skipping MeasuresRow, with the
                                    ' same " | " trimming as the legend. Positions without a
                                    ' report cell keep a Nothing label.
                                    For pMemberColumns = 0 To pGrid.Rows.Fixed - 1

                                        If pMemberColumns = MeasuresRow Then
                                            Continue For
                                        Else
                                            Dim tCurrentUserData_2 = pGrid.GetUserData(pMemberColumns, pColIndex)
                                            If TypeOf tCurrentUserData_2 Is QueryStaticReportMember Then
                                                pStringArraySeries(pRowCntr, pColCntr) += CType(tCurrentUserData_2, QueryStaticReportMember).MemberCaption & " | "
                                            End If
                                        End If

                                    Next

                                    'remove the last rendered |
                                    If pStringArraySeries(pRowCntr, pColCntr) <> "" Then
                                        pStringArraySeries(pRowCntr, pColCntr) = pStringArraySeries(pRowCntr, pColCntr).Substring(0, Len(pStringArraySeries(pRowCntr, pColCntr)) - 3)
                                    End If

                                End If

                                pColIndex = pColIndex + 1

                            Next

                            ' Statistics are stored only for the first row, under the keys
                            ' r_s_0_min, _max, _minIndex, _maxIndex and _sum. The average divides
                            ' by pColCnt + 1 and is written only when there is more than one
                            ' column. Values 4, 6 and 8 give sum 18, average 6, max 8 at index 2
                            ' and min 4 at index 0.
                            If pRowCntr = 0 Then 'first 'series'/ row to configure
                                r.Configuration.SetValue("r_s_" & pRowCntr.ToString & "_min", pRowMin)
                                r.Configuration.SetValue("r_s_" & pRowCntr.ToString & "_max", pRowMax)
                                r.Configuration.SetValue("r_s_" & pRowCntr.ToString & "_minIndex", pRowMinIndex)
                                r.Configuration.SetValue("r_s_" & pRowCntr.ToString & "_maxIndex", pRowMaxIndex)
                                r.Configuration.SetValue("r_s_" & pRowCntr.ToString & "_sum", pRowSum)
                                If pColCnt <> 0 Then
                                    r.Configuration.SetValue("r_s_" & pRowCntr.ToString & "_avg", pRowSum / (pColCnt + 1))
                                End If
                            End If

                            pRowIndex = pRowIndex + 1

                        Next

                        ' renderer_Numeric_Max is the total of all cells in the range, not the
                        ' largest one: cells 4, 6 and 8 give 18.
                        r.Configuration.SetValue("renderer_Numeric_Max", pAbsMax)

                        ' Stacked graphs total each column down all rows, then rank the column
                        ' totals. Because the minimum test is an ElseIf, a column that raises the
                        ' maximum is not also tested as a minimum. Rows [1, 2] and [3, -5] give
                        ' totals 4 and -3, so r_g_max is 4 at index 0, r_g_min is -3 at index 1
                        ' and r_g_avg is 0.5.
                        If pIsStacked Then 'calculation for average, max, min for Stacked Minigraphs (works so for bar horizontal only!)

                            pColIndex = pDataCell.LeftCol
                            pRowIndex = pRowIndex_Referance
                            Dim pRowMax_G As Double = 0.0
                            Dim pRowMin_G As Double = 0.0
                            Dim pRowMaxIndex_G As Integer = 0
                            Dim pRowMinIndex_G As Integer = 0
                            Dim pRowSum_G As Double = 0.0

                            For pColCntr = 0 To pColCnt

                                pRowIndex = pRowIndex_Referance

                                Dim pCheckValue As Double = 0.0

                                For pRowCntr = 0 To pRowCnt

                                    Dim tCurrentUserData = pGrid.GetUserData(pRowIndex, pColIndex)

                                    If TypeOf tCurrentUserData Is QueryStaticReportCell Then
                                        pRenderCellValue = CDbl(CType(tCurrentUserData, QueryStaticReportCell).CellValue)
                                        pCheckValue = pCheckValue + pRenderCellValue
                                    End If

                                    pRowIndex = pRowIndex + 1
                                Next

                                If pColCntr = 0 Then
                                    pRowMax_G = pCheckValue
                                    pRowMin_G = pCheckValue
                                Else

                                    If pCheckValue > pRowMax_G Then
                                        pRowMax_G = pCheckValue
                                        pRowMaxIndex_G = pColCntr
                                    ElseIf pCheckValue < pRowMin_G Then
                                        pRowMin_G = pCheckValue
                                        pRowMinIndex_G = pColCntr
                                    End If
                                End If
                                pRowSum_G = pRowSum_G + pCheckValue

                                pColIndex = pColIndex + 1
                            Next

                            r.Configuration.SetValue("r_g_max", pRowMax_G)
                            r.Configuration.SetValue("r_g_max_Index", pRowMaxIndex_G)
                            r.Configuration.SetValue("r_g_min", pRowMin_G)
                            r.Configuration.SetValue("r_g_min_Index", pRowMinIndex_G)
                            r.Configuration.SetValue("r_g_avg", pRowSum_G / (pColCnt + 1))

                        End If

                        ' Both label arrays are stored for every general-mode renderer, stacked or
                        ' not; labels is indexed by row, then column.
                        r.Configuration.SetValue("labels", pStringArraySeries)
                        r.Configuration.SetValue("legend_labels", pStringArrayLegend)

                        ' measureMaxValue only rises, to the largest column total at least.
                        ' pCalculatedValue is reset once before the columns, so renderer_min ends
                        ' as the smallest column total when that is negative, else 0.
                        If pIsStacked = True Then
                            'search for the absolute max value

                            pCalculatedValue = 0
                            ' With the totals 4 and -3 from the example above and measureMaxValue
                            ' zeroed for a stacked renderer, renderer_max becomes 4 and
                            ' renderer_min -3. A stacked bar_horizontal renderer that reaches this
                            ' mode starts from the measure's maximum instead.
                            For pColCntr = 0 To pColCnt
                                Dim pBarSumValue As Double = 0
                                For pRowCntr = 0 To pRowCnt
                                    pRenderCellValue = r.Configuration.ValuesY(pRowCntr, pColCntr)
                                    pBarSumValue = pBarSumValue + pRenderCellValue
                                Next

                                If measureMaxValue < pBarSumValue Then
                                    measureMaxValue = pBarSumValue
                                End If
                                If pCalculatedValue > pBarSumValue Then
                                    pCalculatedValue = pBarSumValue
                                End If
                            Next
                            r.Configuration.SetValue("renderer_max", measureMaxValue)
                            r.Configuration.SetValue("renderer_min", pCalculatedValue)

                        ElseIf r.Configuration.MiniGraphType = 0 Then 'If charttype = Bar Then
                            If r.Configuration.MergeRows = True AndAlso r.Configuration.MergeColumns = True Then 'if whole table is merged into 1 cell
                                measureMaxValue = tMeasure.MeasureTotalSum
                                r.Configuration.SetValue("renderer_max", measureMaxValue)
                                r.Configuration.SetValue("renderer_min", measureMaxValue)
                                r.Configuration.SetValue("renderer_Numeric_sum", pRenderCellValue)
                            Else
                                measureMaxValue = pAbsMax
                                r.Configuration.SetValue("renderer_max", measureMaxValue)
                                r.Configuration.SetValue("renderer_min", measureMaxValue)
                                r.Configuration.SetValue("renderer_Numeric_sum", pRenderCellValue)
                            End If
                        Else
                            ' Other types take the query measure's maximum for both renderer_max
                            ' and renderer_min, and keep the measure's minimum apart as
                            ' renderer_min_reserve.
                            measureMaxValue = tMeasure.MeasureMaxValue
                            r.Configuration.SetValue("renderer_max", measureMaxValue)
                            r.Configuration.SetValue("renderer_min", measureMaxValue)
                            r.Configuration.SetValue("renderer_min_reserve", measureMinValue)
                            r.Configuration.SetValue("renderer_Numeric_sum", pRenderCellValue)
                        End If

                    End If

                End If

                ' Renderers that are neither summed nor stacked get their axis top now, at 1.1
                ' times their maximum (200 gives 220). The others only report their maximum into
                ' pCurrentMeasureAbsoluteMax, keeping the largest per measure name. In the second
                ' pass, every renderer of a listed measure, stacked or not, has max_value
                ' overwritten from that entry.
                If pDoAverage = False AndAlso r.Configuration.Stacked = False Then

                    r.Configuration.SetValue("max_value", measureMaxValue * 1.1)

                Else

                    If Not pCurrentMeasureAbsoluteMax.ContainsKey(tMeasureName) Then
                        pCurrentMeasureAbsoluteMax.Add(tMeasureName, measureMaxValue)
                    ElseIf pCurrentMeasureAbsoluteMax.Item(tMeasureName) < measureMaxValue Then
                        pCurrentMeasureAbsoluteMax.Item(tMeasureName) = measureMaxValue
                    End If

                End If

                ' min_value is 0 for a non-negative minimum and otherwise leaves 10 percent room,
                ' so -50 gives -55. Renderers whose minimum was zeroed above get 0 here.
                If measureMinValue >= 0 Then
                    r.Configuration.SetValue("min_value", 0.0)
                Else
                    r.Configuration.SetValue("min_value", measureMinValue * 1.1)
                End If

                ' Format strings and the measure's total sum are copied into the configuration.
                ' The exception keys are written only when the measure defines exceptions;
                ' otherwise they keep whatever the configuration already held.
                r.Configuration.SetValue("number_format", tMeasure.FormatStringShort)
                'Newly added for N22301
                r.Configuration.SetValue("MeasureFormat", tMeasure.FormatStringShort)
                r.Configuration.SetValue("Query_Measure_Format", tMeasure.FormatString)
                r.Configuration.SetValue("Query_Measure_Format_To_Use", tMeasure.FormatStringToUse)
                r.Configuration.SetValue("total_sum", tMeasure.MeasureTotalSum)
                If tMeasure.IsExceptionDefined Then
                    'Exception properties
                    r.Configuration.SetValue("exception_defined", tMeasure.IsExceptionDefined)
                    r.Configuration.SetValue("exception_min_color", tMeasure.MinimumBackColor)
                    r.Configuration.SetValue("exception_min_value", tMeasure.MinimumValue)
                    r.Configuration.SetValue("exception_max_color", tMeasure.MaximumBackColor)
                    r.Configuration.SetValue("exception_max_value", tMeasure.MaximumValue)
                End If
            Next

            ' In the second pass these hold one measure's state and are reset at the start of each
            ' measure.
            Dim tRendererAbsMaxValue As Double = 0.0
            Dim tRendererAbsMinValue As Double = 0.0
            Dim tCurrentMeasureAbsoluteMax As Double = 0.0
            Dim tCurrentMeasureAbsoluteMin As Double = 0.0
            Dim tCurrentValuesMeasureFound As Integer = 0
            Dim tMGSupportabilityForMeasure As Integer = 0
            Dim tValuesInRendererFound As Boolean = False

            Try

                For Each tQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In Me.QueryStaticResult.QueryMeasures

                    ' for each measure calculate settings if set.
                    If (tQueryMeasure.Display IsNot Nothing AndAlso tQueryMeasure.Display.MiniGraphType <> MiniGraphType.Image AndAlso tQueryMeasure.Display.MiniGraphType <> MiniGraphType.Sparkline AndAlso tQueryMeasure.IsNumeric) = False Then
                        Continue For
                    End If

                    tCurrentValuesMeasureFound = 0
                    tValuesInRendererFound = False
                    tCurrentMeasureAbsoluteMax = 0.0
                    tCurrentMeasureAbsoluteMin = 0.0
                    tRendererAbsMaxValue = 0.0
                    tRendererAbsMinValue = 0.0
                    tMGSupportabilityForMeasure = 0

                    Try

                        ' tCurrentValuesMeasureFound counts renderers: each adds one, and the
                        ' first renderer whose measure is in pCurrentMeasureAbsoluteMax adds one
                        ' more. The count therefore exceeds renderersToFill.Count only at the last
                        ' renderer, and only when such a renderer exists. Whichever branch that
                        ' last renderer takes then writes the shared limits to every renderer of
                        ' this measure. With three renderers and a hit at the second, the count
                        ' runs 1, 3, 4, and the write happens at the third.
                        For Each tRenderer As GarroTix.MiniGraph.IGraphRenderer In renderersToFill

                            Dim tRendererMeasureName As String = tRenderer.Configuration.GetValue(Of String)("measure")

                            If tQueryMeasure.MeasureName <> tRendererMeasureName Then

                                tCurrentValuesMeasureFound = tCurrentValuesMeasureFound + 1

                                ' Here the last renderer belongs to another measure, yet the
                                ' limits are written to this measure's renderers.
                                If tCurrentValuesMeasureFound > renderersToFill.Count Then

                                    ' go and set renderer values 
                                    Try

                                        For Each tRendererFix As IGraphRenderer In renderersToFill

                                            If tRendererFix.Configuration.GetValue(Of String)("measure") <> tQueryMeasure.MeasureName Then
                                                Continue For
                                            End If

                                            tRendererFix.Configuration.SetValue("abs_min", tCurrentMeasureAbsoluteMin)
                                            tRendererFix.Configuration.SetValue("abs_max", tCurrentMeasureAbsoluteMax)

                                            ' Both extremes non-negative give 0 to 1.1 × max. A
                                            ' negative minimum with a non-negative maximum widens
                                            ' both ends by 10 percent, so -20 and 50 give -22 and
                                            ' 55. Both negative give 1.1 × min to 0. A
                                            ' non-negative minimum with a negative maximum matches
                                            ' no case and writes no graf limits.
                                            If (tCurrentMeasureAbsoluteMin >= 0) AndAlso (tCurrentMeasureAbsoluteMax >= 0) Then
                                                tRendererFix.Configuration.SetValue("min_graf_value", 0.0)
                                                tRendererFix.Configuration.SetValue("max_graf_value", tCurrentMeasureAbsoluteMax * 1.1)

                                            ElseIf (tCurrentMeasureAbsoluteMin < 0) AndAlso (tCurrentMeasureAbsoluteMax >= 0) Then
                                                tRendererFix.Configuration.SetValue("min_graf_value", tCurrentMeasureAbsoluteMin * 1.1)
                                                tRendererFix.Configuration.SetValue("max_graf_value", tCurrentMeasureAbsoluteMax * 1.1)

                                            ElseIf (tCurrentMeasureAbsoluteMin < 0) AndAlso (tCurrentMeasureAbsoluteMax < 0) Then
                                                tRendererFix.Configuration.SetValue("min_graf_value", tCurrentMeasureAbsoluteMin * 1.1)
                                                tRendererFix.Configuration.SetValue("max_graf_value", 0.0)
                                            End If

                                        Next

                                    Catch ex As Exception
                                        ' Errors in the write loop are shown with a tag naming the
                                        ' branch, and the scan continues with the next renderer.
                                        MessageBox.Show("rencount-0" + vbCrLf + ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    End Try
                                End If

                            Else
                                ' we have values in renderers. Go and set values from renderers.

                                If pCurrentMeasureAbsoluteMax.ContainsKey(tRendererMeasureName) = False Then
                                    tCurrentValuesMeasureFound = tCurrentValuesMeasureFound + 1
                                    If tCurrentValuesMeasureFound > renderersToFill.Count Then
                                        Try

                                            For Each tRendererFix As IGraphRenderer In renderersToFill

                                                If tRendererFix.Configuration.GetValue(Of String)("measure") <> tQueryMeasure.MeasureName Then
                                                    Continue For
                                                End If

                                                tRendererFix.Configuration.SetValue("abs_min", tCurrentMeasureAbsoluteMin)
                                                tRendererFix.Configuration.SetValue("abs_max", tCurrentMeasureAbsoluteMax)

                                                If (tCurrentMeasureAbsoluteMin >= 0) AndAlso (tCurrentMeasureAbsoluteMax >= 0) Then
                                                    tRendererFix.Configuration.SetValue("min_graf_value", 0.0)
                                                    tRendererFix.Configuration.SetValue("max_graf_value", tCurrentMeasureAbsoluteMax * 1.1)

                                                ElseIf (tCurrentMeasureAbsoluteMin < 0) AndAlso (tCurrentMeasureAbsoluteMax >= 0) Then
                                                    tRendererFix.Configuration.SetValue("min_graf_value", tCurrentMeasureAbsoluteMin * 1.1)
                                                    tRendererFix.Configuration.SetValue("max_graf_value", tCurrentMeasureAbsoluteMax * 1.1)

                                                ElseIf (tCurrentMeasureAbsoluteMin < 0) AndAlso (tCurrentMeasureAbsoluteMax < 0) Then
                                                    tRendererFix.Configuration.SetValue("min_graf_value", tCurrentMeasureAbsoluteMin * 1.1)
                                                    tRendererFix.Configuration.SetValue("max_graf_value", 0.0)
                                                End If

                                            Next

                                        Catch ex As Exception
                                            MessageBox.Show("rencount-1" + vbCrLf + ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        End Try
                                    End If
                                Else ' determine min-max values in renderer
                                    ' For a recorded measure, renderer_min and renderer_max from
                                    ' the first pass are merged into the measure's extremes. The
                                    ' first such renderer seeds them, so the starting 0 does not
                                    ' count. Each renderer also gets max_value as 1.1 times the
                                    ' per-measure maximum from the first pass: two spline
                                    ' renderers with totals 40 and 90 both get 99.
                                    Try
                                        tValuesInRendererFound = True
                                        tRendererAbsMinValue = tRenderer.Configuration.GetValue(Of Double)("renderer_min")
                                        tRendererAbsMaxValue = tRenderer.Configuration.GetValue(Of Double)("renderer_max")

                                        If tMGSupportabilityForMeasure = 0 Then
                                            tCurrentMeasureAbsoluteMax = tRendererAbsMaxValue
                                            tCurrentMeasureAbsoluteMin = tRendererAbsMinValue
                                            tCurrentValuesMeasureFound = tCurrentValuesMeasureFound + 1
                                        End If

                                        If tRendererAbsMaxValue > tCurrentMeasureAbsoluteMax Then
                                            tCurrentMeasureAbsoluteMax = tRendererAbsMaxValue
                                        End If

                                        If tRendererAbsMinValue < tCurrentMeasureAbsoluteMin Then
                                            tCurrentMeasureAbsoluteMin = tRendererAbsMinValue
                                        End If

                                        tMGSupportabilityForMeasure = tMGSupportabilityForMeasure + 1
                                        measureMaxValue = pCurrentMeasureAbsoluteMax.Item(tRenderer.Configuration.GetValue(Of String)("measure"))
                                        measureMinValue = tRendererAbsMinValue

                                        tRenderer.Configuration.SetValue("max_value", measureMaxValue * 1.1)

                                        ' min_value uses this renderer's own renderer_min with 10
                                        ' percent room, so renderers of one measure share the top
                                        ' of their scale but not the bottom. When the shared
                                        ' maximum is negative, the top is set to 0 instead.
                                        If measureMinValue >= 0 AndAlso measureMaxValue >= 0 Then
                                            tRenderer.Configuration.SetValue("min_value", 0.0)
                                        ElseIf measureMinValue < 0 AndAlso measureMaxValue >= 0 Then
                                            tRenderer.Configuration.SetValue("min_value", measureMinValue * 1.1)

                                        ElseIf measureMinValue < 0 AndAlso measureMaxValue < 0 Then
                                            tRenderer.Configuration.SetValue("min_value", measureMinValue * 1.1)
                                            tRenderer.Configuration.SetValue("max_value", 0.0)
                                        End If

                                        tCurrentValuesMeasureFound = tCurrentValuesMeasureFound + 1
                                    Catch ex As Exception
                                        MessageBox.Show("rencount-contains" + vbCrLf + ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    End Try

                                    ' if we have found measure name in renderer. go and set renderer as max/min values.
                                    If tCurrentValuesMeasureFound > renderersToFill.Count Then
                                        Try

                                            For Each tRendererFix As IGraphRenderer In renderersToFill

                                                If tRendererFix.Configuration.GetValue(Of String)("measure") <> tQueryMeasure.MeasureName Then
                                                    Continue For
                                                End If

                                                tRendererFix.Configuration.SetValue("abs_min", tCurrentMeasureAbsoluteMin)
                                                tRendererFix.Configuration.SetValue("abs_max", tCurrentMeasureAbsoluteMax)

                                                If (tCurrentMeasureAbsoluteMin >= 0) AndAlso (tCurrentMeasureAbsoluteMax >= 0) Then
                                                    tRendererFix.Configuration.SetValue("min_graf_value", 0.0)
                                                    tRendererFix.Configuration.SetValue("max_graf_value", tCurrentMeasureAbsoluteMax * 1.1)

                                                ElseIf (tCurrentMeasureAbsoluteMin < 0) AndAlso (tCurrentMeasureAbsoluteMax >= 0) Then
                                                    tRendererFix.Configuration.SetValue("min_graf_value", tCurrentMeasureAbsoluteMin * 1.1)
                                                    tRendererFix.Configuration.SetValue("max_graf_value", tCurrentMeasureAbsoluteMax * 1.1)

                                                ElseIf (tCurrentMeasureAbsoluteMin < 0) AndAlso (tCurrentMeasureAbsoluteMax < 0) Then
                                                    tRendererFix.Configuration.SetValue("min_graf_value", tCurrentMeasureAbsoluteMin * 1.1)
                                                    tRendererFix.Configuration.SetValue("max_graf_value", 0.0)
                                                End If

                                            Next

                                        Catch ex As Exception
                                            MessageBox.Show("rencount-2" + vbCrLf + ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                        End Try
                                    End If
                                End If

                            End If

                        Next

                        ' When no renderer of this measure was recorded, the query measure's own
                        ' minimum and maximum give abs_min, abs_max and the graf limits for every
                        ' renderer of the measure.
                        If tValuesInRendererFound = False Then

                            tCurrentMeasureAbsoluteMin = tQueryMeasure.MeasureMinValue
                            tCurrentMeasureAbsoluteMax = tQueryMeasure.MeasureMaxValue

                            Try

                                For Each tRendererFix As IGraphRenderer In renderersToFill

                                    If tRendererFix.Configuration.GetValue(Of String)("measure") <> tQueryMeasure.MeasureName Then
                                        Continue For
                                    End If

                                    tRendererFix.Configuration.SetValue("abs_min", tCurrentMeasureAbsoluteMin)
                                    tRendererFix.Configuration.SetValue("abs_max", tCurrentMeasureAbsoluteMax)

                                    If (tCurrentMeasureAbsoluteMin >= 0) AndAlso (tCurrentMeasureAbsoluteMax >= 0) Then
                                        tRendererFix.Configuration.SetValue("min_graf_value", 0.0)
                                        tRendererFix.Configuration.SetValue("max_graf_value", tCurrentMeasureAbsoluteMax * 1.1)

                                    ElseIf (tCurrentMeasureAbsoluteMin < 0) AndAlso (tCurrentMeasureAbsoluteMax >= 0) Then
                                        tRendererFix.Configuration.SetValue("min_graf_value", tCurrentMeasureAbsoluteMin * 1.1)
                                        tRendererFix.Configuration.SetValue("max_graf_value", tCurrentMeasureAbsoluteMax * 1.1)

                                    ElseIf (tCurrentMeasureAbsoluteMin < 0) AndAlso (tCurrentMeasureAbsoluteMax < 0) Then
                                        tRendererFix.Configuration.SetValue("min_graf_value", tCurrentMeasureAbsoluteMin * 1.1)
                                        tRendererFix.Configuration.SetValue("max_graf_value", 0.0)
                                    End If

                                Next

                            Catch ex As Exception
                                MessageBox.Show("renderminmax" + vbCrLf + ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try
                        End If

                    Catch ex As Exception
                        ' A failure while scanning one measure's renderers is reported, and
                        ' scanning resumes with the next measure.
                        MessageBox.Show("MiniGraph_DataLoad" + vbCrLf + vbCrLf + ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Next

            Catch ex As Exception
                ' Reached by errors outside the per-measure try, such as enumerating QueryMeasures
                ' or evaluating the filter test; this ends the second pass.
                MessageBox.Show("renderers to fill qm" + vbCrLf + ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        Catch ex As Exception
            ' Any exception in the first pass, including a failed conversion of an additional
            ' configuration value, lands here and is passed to Utility.E, and the second pass does
            ' not run.
            GarroTix.Orion.Utility.E(ex)
        End Try

    End Sub
End Class

End Namespace
