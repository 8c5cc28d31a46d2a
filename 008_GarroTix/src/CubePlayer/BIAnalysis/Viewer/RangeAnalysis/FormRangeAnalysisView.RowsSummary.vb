' Builds a per-row summary of a query result grid for range analysis.
' PrepareRangeAnalysisRowsSummary scans the source grid once and turns each data row into a
' RangeRow. Each RangeRow holds the row's dimension members and one running total per numeric
' measure, and the rows are cached in RangeRows, so later calls reuse the cache and only redraw
' the target. It then copies or creates three named styles on the target grid. Finally it lays the
' RangeRows out as one header row plus one row per RangeRow, with member columns fixed on the left
' and measure columns after them. SetOnlyCellStyle separately applies a per-measure named style
' and format to a single cell.
#Region "IMPORTS..."

Imports System.Drawing
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid
Imports C1.C1Excel
Imports C1.Win.C1FlexGridPrintable

Imports GarroTix.Controls.WinForms
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

#End Region

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis

    Partial Public Class FormRangeAnalysisView
        Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Forms variables..."

#End Region

#Region "Public PRIVATE procedures..."

        ''' <summary>
        ''' Each measure gets one shared style, named by the prefix plus MeasureName. With the
        ''' default prefix and a measure named Sales, the name is "My_Style_Sales". If the grid has
        ''' no style by that name, a new one is registered based on the passed cStyle. Because
        ''' cStyle is ByVal, reassigning it never reaches the caller. Any exception is swallowed,
        ''' which can leave the cell unstyled or only partly styled.
        ''' </summary>
        Private Sub SetOnlyCellStyle(ByRef ThisGrid As C1FlexGrid, _
                                     ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, _
                                     ByVal cStyle As C1.Win.C1FlexGrid.CellStyle, _
                                     Optional ByVal StyleStrig As String = "My_Style_")

            Try


                If ThisGrid.Styles(StyleStrig & ThisQM.MeasureName) IsNot Nothing Then
                    cStyle = ThisGrid.Styles(StyleStrig & ThisQM.MeasureName)
                Else
                    cStyle = ThisGrid.Styles.Add(StyleStrig & ThisQM.MeasureName, cStyle)
                End If

                ' An empty FormatString leaves the style with an empty format whether or not the
                ' measure is numeric, since both inner branches assign the same value.
                If ThisQM.FormatString <> "" Then
                    cStyle.Format = ThisQM.FormatString
                Else
                    If ThisQM.IsNumeric Then
                        cStyle.Format = ""
                    Else
                        cStyle.Format = ""
                    End If
                End If
                ThisGrid.SetCellStyle(Row, Column, cStyle)
                ' The row only grows, to the font height plus 2 pixels of padding. It is never
                ' shrunk here.
                If cStyle.Font.Height + 2 > ThisGrid.Rows(Row).Height Then
                    ThisGrid.Rows(Row).Height = cStyle.Font.Height + 2
                End If


            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Set the RangeAnalysis data (Single or Dual Dimension)
        ''' </summary>
        Private Sub PrepareRangeAnalysisRowsSummary(ByRef MySourceGrid As C1FlexGrid, _
                                                    ByRef MyTargetGrid As C1FlexGrid)

            ' These three styles are only filled after the scan, from the source grid's named
            ' styles or from defaults.
            Dim cHeaderStyle As CellStyle = Nothing
            Dim cHeaderStyle2 As CellStyle = Nothing
            Dim cDataStyle As CellStyle = Nothing

            ' The cast assumes QueryTableResult holds a QueryTableResult. Any display mode not
            ' listed builds nothing, so the method stops at the empty-rows check unless RangeRows
            ' was filled earlier.
            Select Case CType(Me.QueryTableResult, QueryTableResult).DisplayMode
                Case DisplayModeEnum.Table, DisplayModeEnum.PivotTable

                    ' Rows are built only once. A non-empty RangeRows is reused as it stands, and
                    ' Exit Select jumps straight to filling the target grid.
                    If Me.RangeRows.Count > 0 Then Exit Select

                    ' Any exception ends the scan silently. Rows added before it stay in RangeRows
                    ' and are still rendered.
                    Try
                        Dim mySG As C1FlexGrid = MySourceGrid
                        With Me.QueryTableResult

                            Dim mvci As Integer
                            ' Only data rows are read: the header rows at the top and the
                            ' SumRowCount summary rows at the bottom are skipped.
                            For i As Integer = .FixedRowCount To mySG.Rows.Count - .SumRowCount - 1

                                Dim ThisRangeRow As RangeRow = New RangeRow(Me.RangeMeasures)
                                ' The row's labels come from Member objects stored as user data in
                                ' the fixed columns. The measures-level member is left out, so
                                ' only dimension members identify the row.
                                If mySG.Cols.Fixed > 0 Then
                                    For mvci = 0 To mySG.Cols.Fixed - 1
                                        If Not mySG.GetUserData(i, mvci) Is Nothing AndAlso _
                                            mySG.GetUserData(i, mvci).GetType() Is GetType(Member) Then
                                            Dim ThisMember As Member = mySG.GetUserData(i, mvci)
                                            If ThisMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                                Dim newRRM As RangeRowMember = New RangeRowMember(ThisMember, "")
                                                ThisRangeRow.RangeRowMembers.Add(newRRM)
                                            End If
                                        End If
                                    Next
                                End If

                                ' Cicle columns from ColumnNumber + 1 to since FixedColumnCount Fixed Columns
                                For Each mvQM As QueryMeasure In .QueryMeasures

                                    ' The accumulators restart for every measure of every row.
                                    Dim CellValue As Double = 0.0#
                                    Dim IsPercentCellSet As Boolean = False
                                    Dim FoundCellMeasureNumber As Boolean = False
                                    Dim CellMeasureNumber As Integer = 0

                                    ' Data columns start after the fixed columns and stop before
                                    ' the SumColumnCount summary columns on the right.
                                    For j As Integer = .FixedColumnCount To mySG.Cols.Count - .SumColumnCount - 1
                                        Dim aCell As Cell = Nothing
                                        Dim mvQMmeasure As QueryMeasure = Nothing
                                        If Not MySourceGrid.GetUserData(i, j) Is Nothing AndAlso _
                                            MySourceGrid.GetUserData(i, j).GetType() Is GetType(Cell) Then
                                            aCell = MySourceGrid.GetUserData(i, j)
                                        End If
                                        ' A column's measure is looked up only when its cell holds
                                        ' a Cell, so empty or foreign user data contributes
                                        ' nothing.
                                        If Not aCell Is Nothing Then mvQMmeasure = .GetFastQueryMeasure(MySourceGrid, _
                                                                                                          i, j)

                                        ' A cell counts only if its measure is the current one,
                                        ' appears in RangeMeasures and is numeric. For example,
                                        ' Sales in two columns with 10 and 15 gives CellValue 10
                                        ' and then 25. Each step is written to the row's Sales
                                        ' entry, so 25 is what remains.
                                        If Not mvQMmeasure Is Nothing AndAlso _
                                            mvQMmeasure.MeasureName.Equals(mvQM.MeasureName) AndAlso _
                                            Not Me.RangeMeasures.Item(mvQMmeasure.MeasureName) Is Nothing AndAlso _
                                            mvQMmeasure.IsNumeric Then
                                            FoundCellMeasureNumber = True
                                            CellMeasureNumber += 1
                                            If Not aCell.Value Is Nothing Then
                                                ' A value that cannot be converted to a number is
                                                ' skipped and adds nothing to the total.
                                                Dim tmpCellValue As Double
                                                Try
                                                    tmpCellValue = CType(aCell.Value, Double)
                                                Catch convEx As Exception
                                                    Continue For
                                                End Try
                                                CellValue += tmpCellValue
                                                If Not aCell.FormattedValue Is Nothing Then
                                                    ' Every counted cell that has formatted text
                                                    ' overwrites the percent flag, so the last such cell
                                                    ' in the row decides it.
                                                    IsPercentCellSet = (aCell.FormattedValue.IndexOf("%") > -1)
                                                End If
                                                ThisRangeRow.RangeRowMeasures.Item(mvQM.MeasureName).CellValue = CellValue
                                            End If
                                        End If

                                    Next

                                    ' The measure's IsPercent is only ever set to True here, never
                                    ' cleared. Once one row marks a measure as percent, it stays
                                    ' percent.
                                    If FoundCellMeasureNumber AndAlso IsPercentCellSet Then Me.RangeMeasures.Item(mvQM.MeasureName).IsPercent = True

                                Next

                                ' Rows with no dimension members are dropped, for example a row
                                ' whose only member is on the measures level.
                                If ThisRangeRow.RangeRowMembers.Count > 0 Then Me.RangeRows.Add(ThisRangeRow)

                            Next
                        End With

                    Catch ex As Exception

                    End Try

                ' In cross-join mode the cells hold QueryTableCell objects, and the row's members
                ' come from the cells rather than from fixed columns.
                Case DisplayModeEnum.CrossJoin

                    If Me.RangeRows.Count > 0 Then Exit Select

                    Try
                        Dim mySG As C1FlexGrid = MySourceGrid
                        With Me.QueryTableResult

                            For i As Integer = .FixedRowCount To mySG.Rows.Count - .SumRowCount - 1

                                Dim ThisRangeRow As RangeRow = New RangeRow(Me.RangeMeasures)
                                For Each mvQM As QueryMeasure In .QueryMeasures
                                    Dim CellValue As Double = 0.0#
                                    Dim IsPercentCellSet As Boolean = False
                                    Dim FoundCellMeasureNumber As Boolean = False
                                    Dim CellMeasureNumber As Integer = 0
                                    ' Cicle columns from ColumnNumber + 1 to since FixedColumnCount Fixed Columns
                                    For j As Integer = .FixedColumnCount To mySG.Cols.Count - .SumColumnCount - 1
                                        Dim aCell As QueryTableCell = Nothing
                                        Dim mvQMmeasure As QueryMeasure = Nothing
                                        If Not MySourceGrid.GetUserData(i, j) Is Nothing AndAlso _
                                            MySourceGrid.GetUserData(i, j).GetType() Is GetType(QueryTableCell) Then
                                            aCell = MySourceGrid.GetUserData(i, j)
                                        End If

                                        If Not aCell Is Nothing Then
                                            ' The measure is resolved from the cell's own
                                            ' CellMeasure name, not from the column position.
                                            mvQMmeasure = .QueryMeasures.Item(aCell.CellMeasure)

                                            ' Members are taken from the first cell in the row
                                            ' that carries QueryTableParserMembers. Once the row
                                            ' has any member, later cells are not read for
                                            ' members.
                                            If ThisRangeRow.RangeRowMembers.Count = 0 AndAlso _
                                                Not aCell.CellMembers Is Nothing AndAlso _
                                                aCell.CellMembers.GetType() Is GetType(QueryTableParserMembers) Then
                                                Dim MyCellMembers As QueryTableParserMembers = aCell.CellMembers
                                                If Not MyCellMembers Is Nothing AndAlso _
                                                    MyCellMembers.Count > 0 Then

                                                    For Each aQTPM As QueryTableParserMember In MyCellMembers
                                                        If aQTPM.LevelName <> "[Measures].[MeasuresLevel]" Then
                                                            Dim newRRM As RangeRowMember = New RangeRowMember(aQTPM.Member, "")
                                                            ThisRangeRow.RangeRowMembers.Add(newRRM)
                                                        End If
                                                    Next
                                                End If
                                            End If


                                        End If


                                        If Not mvQMmeasure Is Nothing AndAlso _
                                            mvQMmeasure.MeasureName.Equals(mvQM.MeasureName) AndAlso _
                                            Not Me.RangeMeasures.Item(mvQMmeasure.MeasureName) Is Nothing AndAlso _
                                            mvQMmeasure.IsNumeric Then
                                            FoundCellMeasureNumber = True
                                            CellMeasureNumber += 1
                                            ' A non-numeric cell still sets FoundCellMeasureNumber
                                            ' but adds nothing to the total. The unformatted
                                            ' ValueOriginal is what gets summed.
                                            If aCell.IsNumericCell Then
                                                CellValue += CType(aCell.ValueOriginal, Double)
                                                If Not aCell.FormattedValueOriginal Is Nothing Then
                                                    IsPercentCellSet = (aCell.FormattedValueOriginal.ToString.IndexOf("%") > -1)
                                                End If
                                                ThisRangeRow.RangeRowMeasures.Item(mvQM.MeasureName).CellValue = CellValue
                                            End If
                                        End If

                                    Next

                                    If FoundCellMeasureNumber AndAlso IsPercentCellSet Then Me.RangeMeasures.Item(mvQM.MeasureName).IsPercent = True

                                Next

                                ' As in the table branch, a row without dimension members is not
                                ' kept.
                                If ThisRangeRow.RangeRowMembers.Count > 0 Then Me.RangeRows.Add(ThisRangeRow)

                            Next

                        End With

                    Catch ex As Exception

                    End Try

            End Select

            ' With no rows there is nothing to show, and the target grid is left untouched.
            If Me.RangeRows.Count = 0 Then Exit Sub
            '' Fill RangeRows into a new Table
            ' Set standard CellStyles
            cHeaderStyle = Nothing
            cHeaderStyle2 = Nothing
            cDataStyle = Nothing
            ' Each of the three named styles is handled the same way. If the source grid has it, a
            ' copy based on it is added to the target under the same name; otherwise a default is
            ' created on the target. Row headers are centred, member captions left-aligned and
            ' data right-aligned.
            If Not MySourceGrid.Styles("TableRowHeaderStyle") Is Nothing Then
                cHeaderStyle = MySourceGrid.Styles("TableRowHeaderStyle")
            End If
            If cHeaderStyle Is Nothing Then
                cHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle")
                cHeaderStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
                cHeaderStyle.BackColor = SystemColors.ControlLight
                cHeaderStyle.ForeColor = SystemColors.ControlText
                cHeaderStyle.TextAlign = TextAlignEnum.CenterCenter
            Else
                cHeaderStyle = MyTargetGrid.Styles.Add("TableRowHeaderStyle", cHeaderStyle)
            End If
            If Not MySourceGrid.Styles("TableColumnHeaderStyle") Is Nothing Then
                cHeaderStyle2 = MySourceGrid.Styles("TableColumnHeaderStyle")
            End If
            If cHeaderStyle2 Is Nothing Then
                cHeaderStyle2 = MyTargetGrid.Styles.Add("TableColumnHeaderStyle")
                cHeaderStyle2.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
                cHeaderStyle2.BackColor = SystemColors.ControlLight
                cHeaderStyle2.ForeColor = SystemColors.ControlText
                cHeaderStyle2.TextAlign = TextAlignEnum.LeftCenter
            Else
                cHeaderStyle2 = MyTargetGrid.Styles.Add("TableColumnHeaderStyle", cHeaderStyle2)
            End If
            If Not MySourceGrid.Styles("DataStyle") Is Nothing Then
                cDataStyle = MySourceGrid.Styles("DataStyle")
            End If
            If cDataStyle Is Nothing Then
                cDataStyle = MyTargetGrid.Styles.Add("DataStyle")
                cDataStyle.Font = New Font(MySourceGrid.Font, FontStyle.Regular)
                cDataStyle.BackColor = Color.White
                cDataStyle.ForeColor = SystemColors.ControlText
                cDataStyle.TextAlign = TextAlignEnum.RightCenter
                cDataStyle.Border.Color = SystemColors.Control
            Else
                cDataStyle = MyTargetGrid.Styles.Add("DataStyle", cDataStyle)
            End If

            With MyTargetGrid
                .Redraw = False
                ' The grid's shape comes from the first RangeRow alone. For example, 2 members, 3
                ' measures and 4 rows give 5 columns, 5 rows and 2 fixed columns.
                .Cols.Count = (Me.RangeRows.Item(0).RangeRowMembers.Count + Me.RangeRows.Item(0).RangeRowMeasures.Count)
                .Rows.Count = Me.RangeRows.Count + 1
                .Cols.Fixed = Me.RangeRows.Item(0).RangeRowMembers.Count
                .Rows.Fixed = 1


                ' These layout fields are recorded before the hidden column is inserted, so
                ' mvarFixedColumnCount does not include it.
                mvarFixedColumnCount = Me.RangeRows.Item(0).RangeRowMembers.Count
                mvarFixedRowCount = 1
                mvarColumnCount = Me.RangeRows.Item(0).RangeRowMeasures.Count
                mvarRowCount = Me.RangeRows.Count

                Dim vcr As Integer = 0
                Dim tmpcc As Integer = -1
                For Each tmpMember As RangeRowMember In Me.RangeRows.Item(0).RangeRowMembers
                    tmpcc += 1
                    ' Member header captions are the parent hierarchy captions of the first row's
                    ' members. The Member is kept as user data so the column's dimension can be
                    ' read back later.
                    .Item(vcr, tmpcc) = CType(Me.QueryTableResult, QueryTableResult).SelectedCube.GetParentHeirarchyCaption(tmpMember.Member)
                    .SetCellStyle(vcr, tmpcc, cHeaderStyle)
                    .SetUserData(vcr, tmpcc, tmpMember.Member)
                Next
                For Each tmpMeasures As RangeRowMeasure In Me.RangeRows.Item(0).RangeRowMeasures
                    tmpcc += 1
                    .Item(vcr, tmpcc) = tmpMeasures.Caption
                    .SetCellStyle(vcr, tmpcc, cHeaderStyle)
                    .SetUserData(vcr, tmpcc, tmpMeasures.QueryMeasure)
                    ' The QueryMeasure is stored on both the header cell and the column, so code
                    ' working per column can find its measure.
                    .Cols.Item(tmpcc).UserData = tmpMeasures.QueryMeasure
                Next

                vcr = 1
                For Each tmpRow As RangeRow In Me.RangeRows
                    tmpcc = -1
                    ' Each grid row carries its RangeRow as user data. Measure cells display Value
                    ' while their user data keeps the raw CellValue double.
                    .Rows.Item(vcr).UserData = tmpRow
                    For Each tmpMember As RangeRowMember In tmpRow.RangeRowMembers
                        tmpcc += 1
                        .Item(vcr, tmpcc) = tmpMember.Caption
                        .SetCellStyle(vcr, tmpcc, cHeaderStyle2)
                        .SetUserData(vcr, tmpcc, tmpMember.Member)
                    Next
                    For Each tmpMeasures As RangeRowMeasure In tmpRow.RangeRowMeasures
                        tmpcc += 1
                        .Item(vcr, tmpcc) = tmpMeasures.Value
                        .SetCellStyle(vcr, tmpcc, cDataStyle)
                        .SetUserData(vcr, tmpcc, tmpMeasures.CellValue)
                    Next
                    vcr += 1
                Next

                ' An extra hidden fixed column is inserted at index 0 with the caption "Group",
                ' shifting every other column right by one. In the example above this gives 6
                ' columns, 3 of them fixed.
                .Cols.Insert(0)
                .Cols.Fixed += 1
                .Cols(0).Visible = False
                .Cols(0).Style = cHeaderStyle2

                .Item(0, 0) = "Group"
                .SetCellStyle(0, 0, cHeaderStyle)

                ' Sorting is turned off, so the row order stays the order of RangeRows.
                .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None

                ' The top-left fixed block gets the header style, applied only when its current
                ' style differs.
                If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                    Dim myRange As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                    If Not myRange.StyleNew.Equals(cHeaderStyle) Then myRange.Style = cHeaderStyle
                End If

                ' Row heights become the style's font height plus 2 only when that font is taller
                ' than the grid's. These conditions test counts on QueryTableResult, not on the
                ' target grid.
                If .Font.Height < cHeaderStyle.Font.Height AndAlso _
                    CType(Me.QueryTableResult, QueryTableResult).FixedRowCount > 0 Then
                    For i As Integer = 0 To .Rows.Fixed - 1
                        .Rows(i).Height = cHeaderStyle.Font.Height + 2
                    Next
                End If
                If .Font.Height < cHeaderStyle2.Font.Height AndAlso _
                    CType(Me.QueryTableResult, QueryTableResult).FixedColumnCount > 0 AndAlso _
                    CType(Me.QueryTableResult, QueryTableResult).RowCount > 0 Then
                    For i As Integer = .Rows.Fixed To .Rows.Count - 1
                        .Rows(i).Height = cHeaderStyle2.Font.Height + 2
                    Next
                End If
                ' The data font is applied only if it is also taller than the header font. When it
                ' is, it overwrites the member-row heights set just above.
                If .Font.Height < cDataStyle.Font.Height AndAlso _
                    cDataStyle.Font.Height > cHeaderStyle.Font.Height AndAlso _
                    CType(Me.QueryTableResult, QueryTableResult).ColumnCount > 0 AndAlso _
                    CType(Me.QueryTableResult, QueryTableResult).RowCount > 0 Then
                    For i As Integer = .Rows.Fixed To .Rows.Count - 1
                        .Rows(i).Height = cDataStyle.Font.Height + 2
                    Next
                End If

                ' Columns are auto-sized after all content and heights are set. Redraw stays off
                ' until here so the grid is painted once.
                For i As Integer = 0 To .Cols.Count - 1
                    .AutoSizeCol(i)
                Next

                .Redraw = True

            End With

        End Sub


#End Region


    End Class

End Namespace
