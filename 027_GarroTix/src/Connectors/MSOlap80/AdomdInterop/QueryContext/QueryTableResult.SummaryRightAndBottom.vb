' Builds the summary ("SUM") columns at the right or the summary rows at the bottom of a
' C1FlexGrid that shows a table query result. ShowSummaryRightData and ShowSummaryBottomData size
' the grid from the shared counters mvarColumnCount, mvarRowCount, mvarFixedColumnCount,
' mvarFixedRowCount, mvarSumColumnCount and mvarSumRowCount. They choose per-measure or single
' summary lines by the measures axis, then hand off to the full-view fillers. Those fillers read
' each data cell's user data as a QueryTableCell, group the cells by measure name and write a
' total, average or fixed value into the summary cells. The counters must be set before any filler
' runs, because each filler uses them both to bound its scan and to place its output.
Option Explicit On

Imports System.Windows.Forms
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult

        Inherits QueryResult

        Implements ITableResult

        ''' <summary>
        ''' Writes the average mysum / mycount into the first summary column of Row and gives that
        ''' cell a measure-specific style; nothing happens unless myFound is True. The measure is
        ''' identified from the text of the row's last fixed column. For example, mysum 50 and
        ''' mycount 4 put 12.5 into column Cols.Count - mvarSumColumnCount. When mycount is 0 the
        ''' cell value is left as it was, but the style is still applied.
        ''' </summary>
        Private Sub MeasuresInROWCorner(ByRef Thisgrid As C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal myFound As Boolean, ByVal mysum As Double, ByVal mycount As Double, ByVal MYStyle As CellStyle, Optional ByVal Stringformat As String = "My_Right_Style_", Optional ByVal TipOperacije As String = "SUM")
            Dim myThisQM As QueryMeasure
            Dim i As Integer
            Dim MyTempStyle As CellStyle
            Dim TempMeas As String
            ' The added suffix keeps corner style names apart from the names
            ' MeasuresInROWRightColumn builds with the same default prefix, so the two never share
            ' one named CellStyle.
            Stringformat = Stringformat & "Corner_"
            If myFound = True Then
                'pronadji kakva je operacija u SUM kolonama
                MyTempStyle = MYStyle
                ' The header text loses its last three characters before the lookup; text shorter
                ' than three characters makes Substring throw out of this method.
                TempMeas = Thisgrid(Row, mvarFixedColumnCount - 1).ToString.Substring(0, Thisgrid(Row, mvarFixedColumnCount - 1).ToString.Length - 3)
                ' The unique name "[Measures].[name]" is tried first; when that yields Nothing,
                ' the loop below falls back to the display caption, and the first caption match
                ' wins.
                myThisQM = QueryMeasures.Item(String.Format("[Measures].[{0}]", TempMeas))
                If myThisQM Is Nothing Then
                    For Each tempQM As QueryMeasure In QueryMeasures
                        If TempMeas = tempQM.MeasureCaption Then
                            myThisQM = tempQM
                            Exit For
                        End If
                    Next
                End If
                ' This loop only finds the matched measure's entry so that its name and format
                ' string come from QueryMeasures; when no measure was found, the body never runs
                ' and MYStyle itself is applied below.
                For i = 0 To QueryMeasures.Count - 1
                    If Not myThisQM Is Nothing AndAlso myThisQM.MeasureName.Equals(QueryMeasures(i).MeasureName) Then
                        If myThisQM.IsNumeric Then
                            ' Skipping a zero count keeps the Double division from writing
                            ' Infinity or NaN into the cell.
                            If mycount <> 0 Then
                                Thisgrid(Row, Thisgrid.Cols.Count - mvarSumColumnCount) = mysum / mycount
                            End If
                        End If

                        ' A named style is created once per prefix and measure and then reused, so
                        ' later rows of the same measure share and re-format that one CellStyle; a
                        ' new style is based on MyTempStyle, which is still MYStyle at that point.
                        If Not Thisgrid.Styles.Item(Stringformat & QueryMeasures.Item(i).MeasureName) Is Nothing Then
                            MyTempStyle = Thisgrid.Styles.Item(Stringformat & QueryMeasures.Item(i).MeasureName)
                        Else
                            MyTempStyle = Thisgrid.Styles.Add(Stringformat & QueryMeasures.Item(i).MeasureName, MyTempStyle)
                        End If
                        If QueryMeasures.Item(i).FormatStringToUse <> "" Then
                            MyTempStyle.Format = QueryMeasures.Item(i).FormatStringToUse
                        Else
                            MyTempStyle.Format = "n"
                        End If
                        ' PSET overrides the measure's own format and shows the value as a
                        ' percentage, so 0.256 appears as 25.60%.
                        If TipOperacije = "PSET" Then MyTempStyle.Format = "0.00%"
                        Thisgrid.SetCellStyle(Row, Thisgrid.Cols.Count - mvarSumColumnCount, MyTempStyle)
                        Exit For
                    End If
                Next
                ' Repeating the assignment gives the cell MYStyle when no measure matched; on a
                ' match it re-applies the same named style.
                Thisgrid.SetCellStyle(Row, Thisgrid.Cols.Count - mvarSumColumnCount, MyTempStyle)
                ' Row height only ever grows here: it is raised to the font height plus
                ' RowHeightConstant when that is larger than the current height.
                If MyTempStyle.Font.Height + RowHeightConstant > Thisgrid.Rows(Row).Height Then Thisgrid.Rows(Row).Height = MyTempStyle.Font.Height + RowHeightConstant
            End If
        End Sub

        ''' <summary>
        ''' Puts a fallback into a grid cell whose ADOMD cell may not carry a usable value.
        ''' </summary>
        Private Sub MyCellIfNotValue(ByRef ThisGrid As C1FlexGrid, ByVal Row As Integer, ByVal Column As Integer, ByVal ThisTableCell As Microsoft.AnalysisServices.AdomdClient.Cell, ByVal ThisQM As QueryMeasure)

            ' For a non-numeric measure the raw Value is copied; the cell becomes Nothing when
            ' Value is Nothing or when reading it throws.
            If Not ThisQM.IsNumeric() Then
                'ovo je string ili nesto drugo
                Try
                    If Not ThisTableCell.Value Is Nothing Then
                        ThisGrid(Row, Column) = ThisTableCell.Value
                    Else
                        ThisGrid(Row, Column) = Nothing
                    End If
                Catch ex As Exception
                    ThisGrid(Row, Column) = Nothing
                End Try
            Else
                'ovo je numericka vrednost, ne nudimo druge opcije
                Try
                    ' For a numeric measure the grid cell is cleared only when Value is Nothing or
                    ' reading it throws; otherwise whatever the cell already holds stays.
                    If ThisTableCell.Value Is Nothing Then
                        ThisGrid(Row, Column) = Nothing
                    End If
                Catch ex As Exception
                    ThisGrid(Row, Column) = Nothing
                End Try
            End If

        End Sub 'MyCellIfNotValue
        ''' <summary>
        ''' Writes one row's summary into the first column after the data, mvarColumnCount +
        ''' mvarFixedColumnCount, as both cell value and user data. It acts only when ThisQM's name
        ''' equals ThisQM_1's and myFound is True, and ThisQM_1 must not be Nothing because its name
        ''' is read. With mysum 30 and mycount 3 the cell gets 10, while mycount 0 leaves the raw
        ''' sum of 30.
        ''' </summary>
        Private Sub MeasuresInROWRightColumn(ByRef Thisgrid As C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal ThisQM_1 As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal myFound As Boolean, ByVal mysum As Double, ByVal mycount As Double, ByVal MYStyle As CellStyle, Optional ByVal Stringformat As String = "My_Right_Style_")

            Dim MyTempStyle As CellStyle = Nothing

            If Not ThisQM Is Nothing AndAlso ThisQM.MeasureName.Equals(ThisQM_1.MeasureName) Then
                If myFound = True Then
                    MyTempStyle = MYStyle
                    If ThisQM_1.IsNumeric Then
                        ' Any exception while writing or styling is swallowed; MyTempStyle then
                        ' holds MYStyle or whichever named style was reached, and the styling
                        ' after the block still runs.
                        Try
                            'OVO JE TO TREBALO ZA DIVIDED BY
                            If mycount <> 0 Then
                                mysum = mysum / mycount
                            End If
                            Thisgrid(Row, mvarColumnCount + mvarFixedColumnCount) = mysum
                            Thisgrid.SetUserData(Row, mvarColumnCount + mvarFixedColumnCount, mysum)
                            ' Here styles are named by prefix plus measure name only, and new ones
                            ' are based on MYStyle.
                            If Not Thisgrid.Styles.Item(Stringformat & ThisQM.MeasureName) Is Nothing Then
                                MyTempStyle = Thisgrid.Styles.Item(Stringformat & ThisQM.MeasureName)
                            Else
                                MyTempStyle = Thisgrid.Styles.Add(Stringformat & ThisQM.MeasureName, MYStyle)
                            End If
                            If ThisQM.FormatStringToUse <> "" Then
                                MyTempStyle.Format = ThisQM.FormatStringToUse
                            Else
                                MyTempStyle.Format = "n"
                            End If

                            Thisgrid.SetCellStyle(Row, mvarColumnCount + mvarFixedColumnCount, MyTempStyle)

                        Catch ex As Exception
                        End Try

                    End If
                    ' This also runs for non-numeric measures, where the cell keeps its value and
                    ' only receives MYStyle.
                    Thisgrid.SetCellStyle(Row, mvarColumnCount + mvarFixedColumnCount, MyTempStyle)
                    If MyTempStyle.Font.Height + RowHeightConstant > Thisgrid.Rows(Row).Height Then Thisgrid.Rows(Row).Height = MyTempStyle.Font.Height + RowHeightConstant

                End If
            End If
        End Sub 'MeasuresInROWRightColumn

        ''' <summary>
        ''' Fills the right-hand summary columns. Nothing happens when there is no column axis, and
        ''' when mvarDataArray is Nothing the work goes to ShowSummaryRightDataFast instead.
        ''' Otherwise, measures on columns get one summary column each, measures on rows share a
        ''' single summary column, and no summary rows are added. For example, 5 data columns, 2
        ''' fixed columns and 3 measures on columns give 10 grid columns.
        ''' </summary>
        Private Sub ShowSummaryRightData(ByRef MyGridControl As C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)

            Dim MyLoop As Integer
            Dim myStyleBottom As CellStyle 'stil za donji red i SUM
            Dim myStyleRight As CellStyle 'stil za poslednju kolonu i SUM 
            Dim myStyleRightBottom As CellStyle  'stil za desni donji ugao i SUM  

            'stilovi za kolone i vrste
            Dim myStyleFCols As CellStyle   'stil za fiksne kolone 
            Dim myStyleFRows As CellStyle   'stil za fikse redove 


            Try

                'Exit Function da ne bi bilo lupanja
                If mvarColumnAxis Is Nothing Then
                    Exit Sub
                End If

                'ovo NE jeste BRZI NACIN, i sporo je, NE DOZVOLJAVAM ga...
                If mvarDataArray Is Nothing Then

                    ShowSummaryRightDataFast(MyGridControl, MyImageList16Olap)
                    Exit Sub

                End If


                ' Both counters are reset first, so a measures position that matches neither case
                ' leaves the grid with no summary lines.
                mvarSumRowCount = 0
                mvarSumColumnCount = 0

                Select Case MeasuresAxisPosition
                    Case Orion.Core.MeasuresPositionEnum.MeasuresAreOnColumns

                        mvarSumRowCount = 0
                        mvarSumColumnCount = QueryMeasures.Count

                    Case Orion.Core.MeasuresPositionEnum.MeasuresAreOnRows
                        mvarSumRowCount = 0
                        mvarSumColumnCount = 1

                End Select


                With MyGridControl
                    ' Setting the counts here resizes the grid before any filler runs; the fillers
                    ' subtract the summary counts from Cols.Count and Rows.Count to find where the
                    ' data ends.
                    .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                    .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
                End With


                'OVDE DEFINISANJE BOJA ZA CELIJE ZAGLAVLJA 
                myStyleBottom = StyleBottom(MyGridControl, "QuerySumsBottomStyle") 'stil za donji red i SUM
                myStyleRight = StyleRight(MyGridControl, "QuerySumsRightStyle") 'stil za poslednju kolonu i SUM
                myStyleRightBottom = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle") 'stil za desni donji ugao i SUM

                myStyleFCols = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle") 'stil za fiksne kolone 
                myStyleFRows = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle") 'stil za fikse redove 

                ' Redraw is switched off inside each branch so the many cell writes repaint only
                ' once, when Redraw is turned back on after auto-sizing.
                Select Case MeasuresAxisPosition

                    Case Orion.Core.MeasuresPositionEnum.MeasuresAreOnColumns
                        With MyGridControl
                            .Redraw = False
                            .AllowMerging = AllowMergingEnum.Free
                            MeasuresInCOLSsetFixedRows(MyGridControl, myStyleFCols)
                            MeasuresInCOLUMNS_DataRight_FullView(MyGridControl, myStyleRight, "This_SumRight_data_Bit_Right_", "SUM")


                        End With
                        ' Only the columns layout turns filters on and re-applies the filter
                        ' formatting; the rows layout turns them off.
                        SetFiltersOnGridOn(MyGridControl)
                        SetFullViewFilterFormatedView(MyGridControl, "")
                        RightExtraColumnFilterFormatStyle(MyGridControl, 0, 0, Nothing, False, 0, 0, "")

                    Case Orion.Core.MeasuresPositionEnum.MeasuresAreOnRows
                        With MyGridControl
                            .Redraw = False
                            .AllowMerging = AllowMergingEnum.Free
                            MeasuresInROWSsetFixedRows(MyGridControl, myStyleFCols, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_SUMS)
                            MeasuresInROWS_DataRight_FullView(MyGridControl, myStyleRight, "This_SumRight_data_Bit_Right_", "SUM")

                        End With
                        SetFiltersOnGridOff(MyGridControl)

                End Select
                ' Every column, summary columns included, is auto-sized after all values and
                ' styles are set, so the widths reflect the final content.
                For myLoop = 0 To MyGridControl.Cols.Count - 1
                    MyGridControl.AutoSizeCol(myLoop)
                Next
                MyGridControl.Redraw = True

            Catch ex As Exception
                ' Any failure is swallowed here, but Redraw is restored so the grid does not stay
                ' without repainting.
                If MyGridControl IsNot Nothing Then MyGridControl.Redraw = True
            End Try

        End Sub   'ShowSummaryRightData

        ''' <summary>
        ''' Bottom counterpart of ShowSummaryRightData. Measures on columns add one summary row,
        ''' measures on rows add one summary row per measure, and no summary columns are added. For
        ''' example, 10 data rows, 1 fixed row and 4 measures on rows give 15 grid rows, with the
        ''' sums in rows 11 to 14.
        ''' </summary>
        Private Sub ShowSummaryBottomData(ByRef MyGridControl As C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing)

            Dim MyLoop As Integer
            Dim myStyleBottom As CellStyle 'stil za donji red i SUM
            Dim myStyleRight As CellStyle 'stil za poslednju kolonu i SUM 
            Dim myStyleRightBottom As CellStyle  'stil za desni donji ugao i SUM  

            'stilovi za kolone i vrste
            Dim myStyleFCols As CellStyle   'stil za fiksne kolone 
            Dim myStyleFRows As CellStyle   'stil za fikse redove 


            Try

                'Exit Function da ne bi bilo lupanja
                If mvarColumnAxis Is Nothing Then
                    Exit Sub
                End If

                'ovo je BRZI NACIN
                If mvarDataArray Is Nothing Then

                    ' A Nothing mvarDataArray sends the work to the fast variant with the same
                    ' grid and image list, and this method does nothing more.
                    ShowSummaryBottomDataFast(MyGridControl, MyImageList16Olap)
                    Exit Sub
                End If


                mvarSumRowCount = 0
                mvarSumColumnCount = 0

                Select Case MeasuresAxisPosition
                    Case Orion.Core.MeasuresPositionEnum.MeasuresAreOnColumns

                        mvarSumRowCount = 1
                        mvarSumColumnCount = 0

                    Case Orion.Core.MeasuresPositionEnum.MeasuresAreOnRows
                        mvarSumRowCount = QueryMeasures.Count
                        mvarSumColumnCount = 0

                End Select


                With MyGridControl
                    .Cols.Count = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount
                    .Rows.Count = mvarRowCount + mvarFixedRowCount + mvarSumRowCount
                End With


                'OVDE DEFINISANJE BOJA ZA CELIJE ZAGLAVLJA 
                myStyleBottom = StyleBottom(MyGridControl, "QuerySumsBottomStyle") 'stil za donji red i SUM
                myStyleRight = StyleRight(MyGridControl, "QuerySumsRightStyle") 'stil za poslednju kolonu i SUM
                myStyleRightBottom = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle") 'stil za desni donji ugao i SUM

                myStyleFCols = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle") 'stil za fiksne kolone 
                myStyleFRows = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle") 'stil za fikse redove 

                Select Case MeasuresAxisPosition

                    Case Orion.Core.MeasuresPositionEnum.MeasuresAreOnColumns
                        With MyGridControl
                            .Redraw = False
                            .AllowMerging = AllowMergingEnum.Free
                            ' The localized sums caption goes to the fixed-column setup only in
                            ' the columns layout; the rows layout calls MeasuresInROWSsetFixedCols
                            ' without it.
                            MeasuresInCOLSsetFixedCols(MyGridControl, myStyleFRows, Global.GarroTix.My.Resources.CubePlayerLocalization.MENU_TABLE_RESULTS_DISPLAY_SUMS)
                            MeasuresInCOLUMNS_DataBottom_FullView(MyGridControl, myStyleBottom, "This_SumBottom_data_Bit_Bottom_", "SUM")


                        End With
                        SetFiltersOnGridOn(MyGridControl)

                    Case Orion.Core.MeasuresPositionEnum.MeasuresAreOnRows
                        With MyGridControl
                            .Redraw = False
                            .AllowMerging = AllowMergingEnum.Free
                            MeasuresInROWSsetFixedCols(MyGridControl, myStyleFRows)
                            MeasuresInROWS_DataBottom_FullView(MyGridControl, myStyleBottom, "This_SumBottom_data_Bit_Bottom_", "SUM")

                        End With
                        SetFiltersOnGridOff(MyGridControl)


                End Select
                For myLoop = 0 To MyGridControl.Cols.Count - 1
                    MyGridControl.AutoSizeCol(myLoop)
                Next
                MyGridControl.Redraw = True

            Catch ex As Exception
                If MyGridControl IsNot Nothing Then MyGridControl.Redraw = True
            End Try

        End Sub   'ShowSummaryBottomData




        ''' <summary>
        ''' Fills one summary row per measure below the data, in QueryMeasures order, so row
        ''' mvarRowCount + mvarFixedRowCount + i holds measure i. For each data column it gathers
        ''' the cells whose QueryTableCell user data names that measure and combines them by
        ''' TipOperacije: SUM writes the total as value and user data, AVG writes the total divided
        ''' by the number of matching cells, and PSER writes 1 in percent format. A column with no
        ''' matching cell is left untouched. For example, matching values 4 and 6 give 10 for SUM
        ''' and 5 for AVG.
        ''' </summary>
        Private Overloads Sub MeasuresInROWS_DataBottom_FullView(ByRef ThisGrid As C1FlexGrid, ByVal MyStyle As CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")
            Dim i As Integer
            Dim j As Integer
            Dim sumCount As Double
            Dim sumFound As Boolean
            Dim MyCount As Integer

            Dim FirstRow As Integer
            Dim tempQueryTableCell As QueryTableCell
            Dim PrviNumericMeasure As Integer

            Dim ThisStyle As CellStyle = Nothing
            Dim tempString As String = ""

            'brojac koliko ima SUM kolona
            PrviNumericMeasure = 0

            'Idemo po tabeli i sumiramo po kolonama

            For i = 0 To QueryMeasures.Count - 1

                FirstRow = mvarFixedRowCount
                ' The column range stops before the summary columns, so only data columns are
                ' summarized.
                For j = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1
                    sumCount = 0
                    MyCount = 0
                    sumFound = False
                    ' mycol walks the data rows and stops before the summary rows, whose user data
                    ' may hold plain Double totals that the QueryTableCell conversion below would
                    ' not accept.
                    For mycol = FirstRow To ThisGrid.Rows.Count - mvarSumRowCount - 1

                        tempQueryTableCell = ThisGrid.GetUserData(mycol, j)
                        If Not tempQueryTableCell Is Nothing AndAlso tempQueryTableCell.CellMeasure.Equals(QueryMeasures.Item(i).MeasureName) Then
                            'postoji vrstica sa prosledjenim measure
                            sumFound = True
                            MyCount = MyCount + 1
                            ' Non-numeric matching cells still count toward MyCount and sumFound,
                            ' so they lower an AVG and still give the measure a styled summary
                            ' cell.
                            If tempQueryTableCell.IsNumericCell Then sumCount = sumCount + tempQueryTableCell.ValueOriginal
                        End If
                    Next

                    'ispisujem...
                    If sumFound Then
                        If TipOperacije = "SUM" Then
                            If QueryMeasures.Item(i).IsNumeric Then
                                ThisGrid(mvarRowCount + mvarFixedRowCount + i, j) = sumCount
                                ThisGrid.SetUserData(mvarRowCount + mvarFixedRowCount + i, j, sumCount)
                            End If
                            ThisStyle = ReturnCellStyle(ThisGrid, QueryMeasures.Item(i), mvarRowCount + mvarFixedRowCount + i, j, MyStyle, StringFormat)
                            ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount + i, j, ThisStyle)
                        ElseIf TipOperacije = "AVG" Then
                            If QueryMeasures.Item(i).IsNumeric Then
                                ' MyCount is at least 1 here because sumFound is True, so the
                                ' division is defined; AVG stores no user data, unlike SUM.
                                sumCount = sumCount / MyCount
                                ThisGrid(mvarRowCount + mvarFixedRowCount + i, j) = sumCount
                            End If
                            ThisStyle = ReturnCellStyle(ThisGrid, QueryMeasures.Item(i), mvarRowCount + mvarFixedRowCount + i, j, MyStyle, StringFormat)
                            ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount + i, j, ThisStyle)
                        ElseIf TipOperacije = "PSER" Then
                            If QueryMeasures.Item(i).IsNumeric Then
                                ThisGrid(mvarRowCount + mvarFixedRowCount + i, j) = 1
                                ' PSER changes Format on the passed-in MyStyle object itself, so
                                ' the percent format remains for every later cell that uses that
                                ' style.
                                MyStyle.Format = "0.00%"

                            End If
                            ThisGrid.SetCellStyle(mvarRowCount + mvarFixedRowCount + i, j, MyStyle)
                        End If
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Right-hand counterpart for measures on rows. For each data row j and each measure, it
        ''' totals the matching cells across the data columns and writes the result into the single
        ''' summary column mvarColumnCount + mvarFixedColumnCount. Every measure writes to that same
        ''' column, so a row holding cells of several measures ends up with the result of the last
        ''' matching measure in QueryMeasures order. SUM and PSER also store the value as user data;
        ''' AVG does not.
        ''' </summary>
        Private Overloads Sub MeasuresInROWS_DataRight_FullView(ByRef ThisGrid As C1FlexGrid, ByVal MyStyle As CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")
            Dim i As Integer
            Dim j As Integer
            Dim sumCount As Double
            Dim sumFound As Boolean
            Dim MyCount As Integer

            Dim FirstCol As Integer
            Dim tempQueryTableCell As QueryTableCell
            Dim PrviNumericMeasure As Integer

            Dim ThisStyle As CellStyle = Nothing
            Dim tempString As String = ""

            'brojac koliko ima SUM kolona
            PrviNumericMeasure = 0

            'Idemo po tabeli i sumiramo po kolonama

            For i = 0 To QueryMeasures.Count - 1

                FirstCol = mvarFixedRowCount
                ' Rows from mvarFixedRowCount up to the summary rows are scanned, and the inner
                ' variable myRow walks the data columns up to the summary columns.
                For j = mvarFixedRowCount To ThisGrid.Rows.Count - mvarSumRowCount - 1
                    sumCount = 0
                    MyCount = 0
                    sumFound = False
                    Dim DaLiJeDoubleMeasures = False
                    For myRow = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1
                        tempQueryTableCell = ThisGrid.GetUserData(j, myRow)
                        If Not tempQueryTableCell Is Nothing AndAlso tempQueryTableCell.CellMeasure.Equals(QueryMeasures.Item(i).MeasureName) Then
                            'postoji vrstica sa prosledjenim measure
                            sumFound = True
                            MyCount = MyCount + 1
                            If tempQueryTableCell.IsNumericCell Then sumCount = sumCount + tempQueryTableCell.ValueOriginal
                        End If
                    Next

                    'ispisujem...
                    If sumFound Then
                        If TipOperacije = "SUM" Then
                            If QueryMeasures.Item(i).IsNumeric Then
                                ThisGrid(j, mvarColumnCount + mvarFixedColumnCount) = sumCount
                                ThisGrid.SetUserData(j, mvarColumnCount + mvarFixedColumnCount, sumCount)
                            End If
                            ThisStyle = ReturnCellStyle(ThisGrid, QueryMeasures.Item(i), j, mvarColumnCount + mvarFixedColumnCount, MyStyle, StringFormat)
                            ThisGrid.SetCellStyle(j, mvarColumnCount + mvarFixedColumnCount, ThisStyle)
                        ElseIf TipOperacije = "AVG" Then
                            If QueryMeasures.Item(i).IsNumeric Then
                                sumCount = sumCount / MyCount
                                ThisGrid(j, mvarColumnCount + mvarFixedColumnCount) = sumCount
                            End If
                            ThisStyle = ReturnCellStyle(ThisGrid, QueryMeasures.Item(i), j, mvarColumnCount + mvarFixedColumnCount, MyStyle, StringFormat)
                            ThisGrid.SetCellStyle(j, mvarColumnCount + mvarFixedColumnCount, ThisStyle)
                        ElseIf TipOperacije = "PSER" Then
                            If QueryMeasures.Item(i).IsNumeric Then
                                ThisGrid(j, mvarColumnCount + mvarFixedColumnCount) = 1
                                ThisGrid.SetUserData(j, mvarColumnCount + mvarFixedColumnCount, 1)
                            End If
                            ' The percent format is set on MyStyle even for a non-numeric measure,
                            ' whose cell gets no value, and the change stays on that shared style
                            ' object.
                            MyStyle.Format = "0.00%"
                            ThisGrid.SetCellStyle(j, mvarColumnCount + mvarFixedColumnCount, MyStyle)
                        End If
                    End If
                Next
            Next

        End Sub


        Private Overloads Sub MeasuresInROWS_DataRightCorner_FullView(ByRef ThisGrid As C1FlexGrid, ByVal MyStyle As CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")
            Dim ThisStyle As CellStyle = Nothing
            Dim tempString As String = ""
            Dim PrviNumericMeasure As Integer

            PrviNumericMeasure = 0

        End Sub


    End Class 'QueryTableResult

End Namespace 'GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
