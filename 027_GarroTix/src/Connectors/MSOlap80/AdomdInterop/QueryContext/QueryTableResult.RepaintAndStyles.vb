' Sizes the rows and columns of a C1FlexGrid that shows a query result, and creates the named cell
' styles it needs when they are missing. RepaintGrid is also reached through the ITableResult
' interface via RepaintGrid2. It first fetches or creates the header and data styles, then derives
' row heights from font heights according to DisplayMode, then picks a style set for summary rows
' and columns according to ResultsMode. Each Style helper looks a style up by name and builds it
' with default colours, font and alignment only when it does not exist yet, so styles customized
' elsewhere keep their settings. GridClearNewStyles removes styles whose names start with certain
' prefixes.
Option Explicit On

Imports GarroTix.Orion.Core
Imports System.Drawing
Imports System.Windows.Forms
Imports GarroTix.Orion
Imports System.Collections.Generic
Imports C1.Win.C1FlexGrid
Imports GarroTix.MiniGraph
Imports GarroTix.Common.Tooltips
Imports GarroTix.Utility.Imaging
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Properties


Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

        ''' <summary>
        ''' Removes from the grid every style at index 21 or above whose name begins with one of
        ''' five prefixes; styles below index 21 are never examined.
        ''' </summary>
        Private Sub GridClearNewStyles(ByVal mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid)
            Try
                ' Walking the collection from the end toward index 21 means that removing item i
                ' does not shift the positions of the items still to be checked.
                For i As Integer = mygridcontrol.Styles.Count - 1 To 21 Step -1
                    ' StartsWith is case-sensitive here, so a style named "new_x" survives while
                    ' "New_x" is removed.
                    If mygridcontrol.Styles.Item(i).Name.StartsWith("This") _
                    Or mygridcontrol.Styles.Item(i).Name.StartsWith("New_") _
                    Or mygridcontrol.Styles.Item(i).Name.StartsWith("NewSty") _
                    Or mygridcontrol.Styles.Item(i).Name.StartsWith("NCMS") _
                    Or mygridcontrol.Styles.Item(i).Name.StartsWith("NRMS") Then
                        ' If any step throws, the empty Catch below ends the sweep without
                        ' reporting it, and styles already removed stay removed.
                        mygridcontrol.Styles.Remove(mygridcontrol.Styles.Item(i))
                    End If
                Next
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Sets row heights and column widths for the result grid from the font heights of its
        ''' named styles. The padding added to each height is the member Me.RowHeightConstant, which
        ''' is separate from the local RowHeightConstant declared below. Every path out of the
        ''' method turns Redraw back on, including the exception handler.
        ''' </summary>
        Friend Sub RepaintGrid(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal ControlString As String = "")
            Dim QueryRightBottomStyle As CellStyle
            Dim QueryBottomStyle As CellStyle
            Dim QueryRightStyle As CellStyle
            Dim QueryExtraColumnStyle As CellStyle
            Dim QueryExtraRowStyle As CellStyle
            Dim ExtraRowStyle As CellStyle
            Dim ExtraColumnStyle As CellStyle
            Dim NumberFormatStyle As CellStyle
            Dim RowHeightConstant As Integer
            Try
                '**************
                '** DATA-ZEILE einstellen
                '***************************

                QueryBottomStyle = Nothing
                QueryRightStyle = Nothing
                QueryRightBottomStyle = Nothing
                QueryExtraColumnStyle = Nothing
                QueryExtraRowStyle = Nothing

                ' The header and data styles are fetched or created first because their font
                ' heights drive all the sizing below.
                ExtraRowStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
                ExtraColumnStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
                NumberFormatStyle = StyleData(MyGridControl, "DataStyle")
                ' The local RowHeightConstant starts as the data font height and may be replaced
                ' by a measure style's font height in the loop that follows.
                RowHeightConstant = NumberFormatStyle.Font.Height

                With MyGridControl
                    ' Painting stays suspended while heights and widths change, so the grid
                    ' repaints once at the end instead of once per row.
                    .Redraw = False
                    ' **************************************************
                    ' ***        IF MEASURESTYLE IS NEEDED           ***
                    ' **************************************************
                    Dim DiffStylei As CellStyle
                    ' For each query measure, a style named after the measure caption plus
                    ' "_MeasureStyle" is looked up, and created when the collection reports that
                    ' measure styles are unavailable.
                    For i As Integer = 0 To QueryMeasures.Count - 1
                        Dim MESTY As String = Me.QueryMeasures(i).MeasureCaption + "_MeasureStyle"
                        If Not .Styles(MESTY) Is Nothing Then
                            ' Each existing measure style overwrites the value, so the last one
                            ' found wins, not the largest. Example: data font 13, measure styles
                            ' of 16 then 12, so the loop leaves 12 and the check after the loop
                            ' raises it back to 13.
                            RowHeightConstant = .Styles(MESTY).Font.Height
                        End If
                        ' IsMeasureStyleAvailable is read from the collection, not from the single
                        ' measure, so one flag decides for every measure whether a copy of
                        ' DataStyle is built.
                        If QueryMeasures.IsMeasureStyleAvailable = False Then
                            DiffStylei = .Styles.Add(MESTY)
                            DiffStylei.ForeColor = NumberFormatStyle.ForeColor
                            DiffStylei.BackColor = NumberFormatStyle.BackColor
                            DiffStylei.Border.Color = NumberFormatStyle.Border.Color
                            DiffStylei.Border.Direction = NumberFormatStyle.Border.Direction
                            DiffStylei.Border.Style = NumberFormatStyle.Border.Style
                            DiffStylei.Border.Width = NumberFormatStyle.Border.Width
                            DiffStylei.Font = NumberFormatStyle.Font
                        End If
                    Next

                    ' The data font height is the floor for data row sizing, whatever the measure
                    ' styles held.
                    If NumberFormatStyle.Font.Height > RowHeightConstant Then RowHeightConstant = NumberFormatStyle.Font.Height

                    ' Both branches run the same three sizing blocks. Later blocks overwrite
                    ' heights set by earlier ones, so the bottom block has the final say over data
                    ' rows when its condition holds.
                    Select Case DisplayMode
                        Case DisplayModeEnum.TableAndChart

                            ' Row Header
                            If .Font.Height < ExtraRowStyle.Font.Height AndAlso FixedRowCount > 0 Then
                                For i As Integer = 0 To FixedRowCount - 1
                                    ' Fixed rows grow to the row header font height plus the
                                    ' member padding, but only when that font is taller than the
                                    ' grid's own font.
                                    .Rows(i).Height = ExtraRowStyle.Font.Height + Me.RowHeightConstant
                                Next
                            End If

                            ' Column Header
                            If .Font.Height < ExtraColumnStyle.Font.Height AndAlso FixedColumnCount > 0 AndAlso RowCount > 0 Then
                                ' The column header block resizes data rows, from FixedRowCount to
                                ' the end, to the column header font height; the bottom block may
                                ' replace this.
                                For i As Integer = FixedRowCount To .Rows.Count - 1
                                    .Rows(i).Height = ExtraColumnStyle.Font.Height + Me.RowHeightConstant
                                Next
                            End If

                            ' Bottom
                            If .Font.Height < RowHeightConstant AndAlso RowHeightConstant > ExtraRowStyle.Font.Height AndAlso ColumnCount > 0 AndAlso RowCount > 0 Then
                                ' Applies only when the local RowHeightConstant exceeds both the
                                ' grid font and the row header font. Example: grid font 13, row
                                ' header 14, local 16, padding 4 gives each data row a height of
                                ' 20.
                                For i As Integer = FixedRowCount To .Rows.Count - 1
                                    .Rows(i).Height = RowHeightConstant + Me.RowHeightConstant
                                Next
                            End If

                        ' The same three sizing rules as the TableAndChart branch.
                        Case DisplayModeEnum.Table, DisplayModeEnum.Chart

                            ' Row Header
                            If .Font.Height < ExtraRowStyle.Font.Height AndAlso FixedRowCount > 0 Then
                                For i As Integer = 0 To FixedRowCount - 1
                                    .Rows(i).Height = ExtraRowStyle.Font.Height + Me.RowHeightConstant
                                Next
                            End If

                            ' Top
                            If .Font.Height < ExtraColumnStyle.Font.Height AndAlso FixedColumnCount > 0 AndAlso RowCount > 0 Then
                                For i As Integer = FixedRowCount To .Rows.Count - 1
                                    .Rows(i).Height = ExtraColumnStyle.Font.Height + Me.RowHeightConstant
                                Next
                            End If

                            ' Bottom
                            If .Font.Height < RowHeightConstant AndAlso RowHeightConstant > ExtraRowStyle.Font.Height AndAlso ColumnCount > 0 AndAlso RowCount > 0 Then
                                For i As Integer = FixedRowCount To .Rows.Count - 1
                                    .Rows(i).Height = RowHeightConstant + Me.RowHeightConstant
                                Next
                            End If

                    End Select

                    ' Picks the named style set for summary rows and columns according to the
                    ' results mode. NormalGrid and Min_Max finish their work inside the case and
                    ' leave early; a mode not listed here leaves every style Nothing, and the
                    ' guards below then end the method.
                    Select Case ResultsMode

                        Case GridResultsModeEnum.NormalGrid, GridResultsModeEnum.NormalGrid_GroupMeasures
                            ' With KPIs defined, every data row above the summary rows gets a
                            ' minimum height of 36 so the KPI content has room. Taller rows keep
                            ' their height.
                            If IsKPIdefined Then
                                For i As Integer = FixedRowCount To .Rows.Count - 1 - Me.mvarSumRowCount
                                    If .Rows(i).Height < 36 Then .Rows(i).Height = 36
                                Next
                            End If
                            ' Column widths are fitted to content only after the row heights are
                            ' final.
                            For i As Integer = 0 To .Cols.Count - 1
                                .AutoSizeCol(i)
                            Next
                            .Redraw = True
                            ' Normal grids have no summary styling, so the method ends here once
                            ' Redraw is back on.
                            Exit Sub

                        ' The percentage, rank, sum/movement, average and difference cases differ
                        ' only in the names of their bottom, right and corner styles. They all
                        ' share TableExtraColumnHeaderStyle and TableExtraRowHeaderStyle for the
                        ' extra headers.
                        Case GridResultsModeEnum.Percentage_In_Series
                            QueryBottomStyle = StyleBottom(MyGridControl, "QueryPercentInSeriesBottomStyle")
                            QueryRightStyle = StyleRight(MyGridControl, "QueryPercentInSeriesRightStyle")
                            QueryRightBottomStyle = StyleRightBottom(MyGridControl, "QueryPercentInSeriesRightBottomStyle")
                            QueryExtraColumnStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
                            QueryExtraRowStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

                        Case GridResultsModeEnum.Percentage_In_Set
                            QueryBottomStyle = StyleBottom(MyGridControl, "QueryPercentInSetBottomStyle")
                            QueryRightStyle = StyleRight(MyGridControl, "QueryPercentInSetRightStyle")
                            QueryRightBottomStyle = StyleRightBottom(MyGridControl, "QueryPercentInSetRightBottomStyle")
                            QueryExtraColumnStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
                            QueryExtraRowStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")


                        Case GridResultsModeEnum.Rank
                            QueryBottomStyle = StyleBottom(MyGridControl, "QueryRankBottomStyle")
                            QueryRightStyle = StyleRight(MyGridControl, "QueryRankRightStyle")
                            QueryRightBottomStyle = StyleRightBottom(MyGridControl, "QueryRankRightBottomStyle")
                            QueryExtraColumnStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
                            QueryExtraRowStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

                        ' Sum and both Movement modes share one set of style names, so customizing
                        ' QuerySumsBottomStyle affects all three.
                        Case GridResultsModeEnum.Sum, GridResultsModeEnum.Movement, _
                        GridResultsModeEnum.Movement_GroupMeasures

                            QueryBottomStyle = StyleBottom(MyGridControl, "QuerySumsBottomStyle")
                            QueryRightStyle = StyleRight(MyGridControl, "QuerySumsRightStyle")
                            QueryRightBottomStyle = StyleRightBottom(MyGridControl, "QuerySumsRightBottomStyle")
                            QueryExtraColumnStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
                            QueryExtraRowStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

                        Case GridResultsModeEnum.Average
                            QueryBottomStyle = StyleBottom(MyGridControl, "QueryAverageBottomStyle")
                            QueryRightStyle = StyleRight(MyGridControl, "QueryAverageRightStyle")
                            QueryRightBottomStyle = StyleRightBottom(MyGridControl, "QueryAverageRightBottomStyle")
                            QueryExtraColumnStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
                            QueryExtraRowStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

                        Case GridResultsModeEnum.Difference
                            QueryBottomStyle = StyleBottom(MyGridControl, "QueryDifferenceBottomStyle")
                            QueryRightStyle = StyleRight(MyGridControl, "QueryDifferenceRightStyle")
                            QueryRightBottomStyle = StyleRightBottom(MyGridControl, "QueryDifferenceRightBottomStyle")
                            QueryExtraColumnStyle = StyleFixedExtraCol(MyGridControl, "TableExtraColumnHeaderStyle")
                            QueryExtraRowStyle = StyleFixedExtraRow(MyGridControl, "TableExtraRowHeaderStyle")

                        ' Min_Max uses its own pair of highlight styles instead of the summary
                        ' style set, created with fixed colours only when missing, and finishes
                        ' inside this case.
                        Case GridResultsModeEnum.Min_Max
                            Dim QueryMaxStyle As CellStyle
                            Dim QueryMinStyle As CellStyle

                            If Not MyGridControl.Styles("QueryMaxStyle") Is Nothing Then
                                QueryMaxStyle = MyGridControl.Styles("QueryMaxStyle")
                            Else
                                QueryMaxStyle = MyGridControl.Styles.Add("QueryMaxStyle")
                                QueryMaxStyle.BackColor = Color.LightCoral
                                QueryMaxStyle.ForeColor = Color.White
                                QueryMaxStyle.TextAlign = TextAlignEnum.RightCenter
                            End If
                            If Not MyGridControl.Styles("QueryMinStyle") Is Nothing Then
                                QueryMinStyle = MyGridControl.Styles("QueryMinStyle")
                            Else
                                QueryMinStyle = MyGridControl.Styles.Add("QueryMinStyle")
                                QueryMinStyle.BackColor = Color.LightBlue
                                QueryMinStyle.ForeColor = Color.White
                                QueryMinStyle.TextAlign = TextAlignEnum.RightCenter
                            End If

                            ' Data rows are sized from whichever highlight font is taller, and
                            ' only when that font exceeds both the grid font and the local
                            ' RowHeightConstant. Example: max 16, min 14, grid 13, local 13 gives
                            ' rows 16 plus padding. When the two are equal, the max style is used.
                            If QueryMaxStyle.Font.Height > QueryMinStyle.Font.Height Then
                                If .Font.Height < QueryMaxStyle.Font.Height AndAlso QueryMaxStyle.Font.Height > RowHeightConstant AndAlso ColumnCount > 0 AndAlso RowCount > 0 Then
                                    For i As Integer = FixedRowCount To .Rows.Count - 1
                                        .Rows(i).Height = QueryMaxStyle.Font.Height + Me.RowHeightConstant
                                    Next
                                End If
                            ElseIf QueryMaxStyle.Font.Height < QueryMinStyle.Font.Height Then
                                If .Font.Height < QueryMinStyle.Font.Height AndAlso QueryMinStyle.Font.Height > RowHeightConstant AndAlso ColumnCount > 0 AndAlso RowCount > 0 Then
                                    For i As Integer = FixedRowCount To .Rows.Count - 1
                                        .Rows(i).Height = QueryMinStyle.Font.Height + Me.RowHeightConstant
                                    Next
                                End If
                            ElseIf QueryMaxStyle.Font.Height = QueryMinStyle.Font.Height Then
                                If .Font.Height < QueryMaxStyle.Font.Height AndAlso QueryMaxStyle.Font.Height > RowHeightConstant AndAlso ColumnCount > 0 AndAlso RowCount > 0 Then
                                    For i As Integer = FixedRowCount To .Rows.Count - 1
                                        .Rows(i).Height = QueryMaxStyle.Font.Height + Me.RowHeightConstant
                                    Next
                                End If
                            End If


                            For i As Integer = 0 To .Cols.Count - 1
                                .AutoSizeCol(i)
                            Next
                            .Redraw = True
                            ' Exits before the summary row and column logic, which Min_Max does
                            ' not use.
                            Exit Sub

                    End Select

                    ' These checks stop the method, with painting restored, for any mode that did
                    ' not assign a complete style set.
                    If QueryBottomStyle Is Nothing Then .Redraw = True : Exit Sub
                    If QueryRightStyle Is Nothing Then .Redraw = True : Exit Sub
                    If QueryRightBottomStyle Is Nothing Then .Redraw = True : Exit Sub
                    If QueryExtraColumnStyle Is Nothing Then .Redraw = True : Exit Sub
                    If QueryExtraRowStyle Is Nothing Then .Redraw = True : Exit Sub

                    ' Summary rows sit after the data rows, from mvarRowCount + mvarFixedRowCount
                    ' to the last row, and are sized only when there are any.
                    If mvarSumRowCount > 0 Then
                        If .Font.Height < QueryExtraRowStyle.Font.Height Then
                            ' Each of the three blocks that follows overwrites the summary row
                            ' heights only when its font is taller than the grid font and the
                            ' fonts tested before it. Example: extra row 12, bottom 14, corner 14
                            ' leaves the rows at 14 plus padding, because the corner block needs
                            ' to be strictly taller than the bottom style.
                            For i As Integer = mvarRowCount + mvarFixedRowCount To .Rows.Count - 1
                                .Rows(i).Height = QueryExtraRowStyle.Font.Height + Me.RowHeightConstant
                            Next
                        End If

                        If .Font.Height < QueryBottomStyle.Font.Height AndAlso QueryBottomStyle.Font.Height > QueryExtraRowStyle.Font.Height Then
                            For i As Integer = mvarRowCount + mvarFixedRowCount To .Rows.Count - 1
                                .Rows(i).Height = QueryBottomStyle.Font.Height + Me.RowHeightConstant
                            Next
                        End If

                        ' The corner style wins only when its font is taller than both the extra
                        ' row style and the bottom style.
                        If .Font.Height < QueryRightBottomStyle.Font.Height AndAlso
                            (QueryRightBottomStyle.Font.Height > QueryExtraRowStyle.Font.Height AndAlso
                             QueryRightBottomStyle.Font.Height > QueryBottomStyle.Font.Height) Then
                            For i As Integer = mvarRowCount + mvarFixedRowCount To .Rows.Count - 1
                                .Rows(i).Height = QueryRightBottomStyle.Font.Height + Me.RowHeightConstant
                            Next
                        End If
                    End If

                    ' With summary columns present, the header rows and the non-summary data rows
                    ' may need to grow for the extra column header and right-hand styles.
                    If mvarSumColumnCount > 0 Then
                        ' Fixed rows grow to the extra column header font only when a
                        ' TableRowHeaderStyle exists and its font is shorter. If that style is
                        ' missing, this block is skipped.
                        If .Font.Height < QueryExtraColumnStyle.Font.Height AndAlso Not .Styles("TableRowHeaderStyle") Is Nothing AndAlso .Styles("TableRowHeaderStyle").Font.Height < QueryExtraColumnStyle.Font.Height Then
                            For i As Integer = 0 To FixedRowCount - 1
                                .Rows(i).Height = QueryExtraColumnStyle.Font.Height + Me.RowHeightConstant
                            Next
                        End If

                        ' Data rows above the summary rows grow to the right-hand style font only
                        ' when DataStyle exists and is shorter. Summary rows keep the height set
                        ' in the block above.
                        If .Font.Height < QueryRightStyle.Font.Height AndAlso RowCount > 0 AndAlso Not .Styles("DataStyle") Is Nothing AndAlso .Styles("DataStyle").Font.Height < QueryRightStyle.Font.Height Then
                            For i As Integer = FixedRowCount To .Rows.Count - 1 - mvarSumRowCount
                                .Rows(i).Height = QueryRightStyle.Font.Height + Me.RowHeightConstant
                            Next
                        End If
                    End If

                    ' Column widths are fitted after all row heights are settled, matching the
                    ' early-exit paths.
                    For i As Integer = 0 To .Cols.Count - 1
                        .AutoSizeCol(i)
                    Next

                    .Redraw = True
                End With

            Catch ex As Exception
                ' Restores painting so an exception partway through does not leave the grid
                ' frozen. The sizing already applied stays in place.
                MyGridControl.Redraw = True
            End Try

        End Sub
#Region "ITableResult"
        ''' <summary>
        ''' Explicit, private implementation of ITableResult.RepaintGrid that forwards both
        ''' arguments unchanged, so callers that hold only the interface get the same sizing.
        ''' </summary>
        Private Sub RepaintGrid2(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal ControlString As String = "") Implements ITableResult.RepaintGrid
            RepaintGrid(MyGridControl, ControlString)
        End Sub
#End Region




        ''' <summary>
        ''' Returns the named data-cell style, creating it on first use as a regular-weight copy of
        ''' the grid font, black on white, right-aligned, with a border in the system control
        ''' colour. An existing style is returned as is.
        ''' </summary>
        Private Function StyleData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle
            Dim FixedNumberStyle As C1.Win.C1FlexGrid.CellStyle

            If Not MyGridControl.Styles(StyleName) Is Nothing Then
                FixedNumberStyle = MyGridControl.Styles(StyleName)
            Else
                FixedNumberStyle = MyGridControl.Styles.Add(StyleName)
                FixedNumberStyle.Font = New Font(MyGridControl.Font, FontStyle.Regular)
                FixedNumberStyle.BackColor = Color.White
                FixedNumberStyle.ForeColor = Color.Black
                FixedNumberStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
                FixedNumberStyle.Border.Color = SystemColors.Control
            End If
            Return FixedNumberStyle

        End Function
        ''' <summary>
        ''' Returns the named row header style, creating it when missing as regular weight, white on
        ''' steel blue, centred. RepaintGrid reads its font height to size fixed rows.
        ''' </summary>
        Private Function StyleFixedRow(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle
            Dim FixedStyle As C1.Win.C1FlexGrid.CellStyle

            If Not MyGridControl.Styles(StyleName) Is Nothing Then
                FixedStyle = MyGridControl.Styles(StyleName)
            Else
                FixedStyle = MyGridControl.Styles.Add(StyleName)
                FixedStyle.Font = New Font(MyGridControl.Font, FontStyle.Regular)
                FixedStyle.BackColor = Color.SteelBlue
                FixedStyle.ForeColor = Color.White
                FixedStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
            End If
            Return FixedStyle

        End Function
        ''' <summary>
        ''' Returns the named column header style. It differs from the row header default only in
        ''' left alignment, and is created only when missing.
        ''' </summary>
        Private Function StyleFixedCol(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle
            Dim FixedStyle As C1.Win.C1FlexGrid.CellStyle

            If Not MyGridControl.Styles(StyleName) Is Nothing Then
                FixedStyle = MyGridControl.Styles(StyleName)
            Else
                FixedStyle = MyGridControl.Styles.Add(StyleName)
                FixedStyle.Font = New Font(MyGridControl.Font, FontStyle.Regular)
                FixedStyle.BackColor = Color.SteelBlue
                FixedStyle.ForeColor = Color.White
                FixedStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.LeftCenter
            End If

            Return FixedStyle

        End Function
        ''' <summary>
        ''' Returns the named bottom summary style, creating it as bold, black on light yellow,
        ''' right-aligned. Its defaults are identical to StyleRight, so the two differ only by the
        ''' name they are stored under.
        ''' </summary>
        Private Function StyleBottom(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle
            Dim FixedStyle As C1.Win.C1FlexGrid.CellStyle

            If Not MyGridControl.Styles(StyleName) Is Nothing Then
                FixedStyle = MyGridControl.Styles(StyleName)
            Else
                FixedStyle = MyGridControl.Styles.Add(StyleName)
                FixedStyle.Font = New Font(MyGridControl.Font, FontStyle.Bold)
                FixedStyle.BackColor = Color.LightYellow
                FixedStyle.ForeColor = Color.Black
                FixedStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            End If
            Return FixedStyle

        End Function

        ''' <summary>
        ''' Returns the named right-hand summary style, created with the same bold light-yellow
        ''' defaults as StyleBottom when missing.
        ''' </summary>
        Private Function StyleRight(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle
            Dim FixedStyle As C1.Win.C1FlexGrid.CellStyle

            If Not MyGridControl.Styles(StyleName) Is Nothing Then
                FixedStyle = MyGridControl.Styles(StyleName)
            Else
                FixedStyle = MyGridControl.Styles.Add(StyleName)
                FixedStyle.Font = New Font(MyGridControl.Font, FontStyle.Bold)
                FixedStyle.BackColor = Color.LightYellow
                FixedStyle.ForeColor = Color.Black
                FixedStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            End If
            Return FixedStyle

        End Function
        ''' <summary>
        ''' Returns the named corner style where summary rows and columns meet, created as bold
        ''' white on steel blue and right-aligned. Its font height can decide the summary row
        ''' height.
        ''' </summary>
        Private Function StyleRightBottom(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle
            Dim FixedStyle As C1.Win.C1FlexGrid.CellStyle

            If Not MyGridControl.Styles(StyleName) Is Nothing Then
                FixedStyle = MyGridControl.Styles(StyleName)
            Else
                FixedStyle = MyGridControl.Styles.Add(StyleName)
                FixedStyle.Font = New Font(MyGridControl.Font, FontStyle.Bold)
                FixedStyle.BackColor = Color.SteelBlue
                FixedStyle.ForeColor = Color.White
                FixedStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            End If
            Return FixedStyle

        End Function

        ''' <summary>
        ''' Returns the extra column header style. When first created it wraps words and turns
        ''' trimming off, so long header text breaks across lines instead of being cut. Its font
        ''' height can enlarge the fixed rows.
        ''' </summary>
        Private Function StyleFixedExtraCol(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle
            Dim FixedStyle As C1.Win.C1FlexGrid.CellStyle

            If Not MyGridControl.Styles(StyleName) Is Nothing Then
                FixedStyle = MyGridControl.Styles(StyleName)
            Else
                FixedStyle = MyGridControl.Styles.Add(StyleName)
                FixedStyle.Font = New Font(MyGridControl.Font, FontStyle.Regular)
                FixedStyle.BackColor = Color.SteelBlue
                FixedStyle.ForeColor = Color.White
                FixedStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter
                FixedStyle.Trimming = StringTrimming.None
                FixedStyle.WordWrap = True
            End If

            Return FixedStyle

        End Function
        ''' <summary>
        ''' Returns the extra row header style, created centred in white on steel blue without the
        ''' word wrap given to the column variant. Its font height is the baseline for summary row
        ''' heights.
        ''' </summary>
        Private Function StyleFixedExtraRow(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal StyleName As String) As C1.Win.C1FlexGrid.CellStyle
            Dim FixedStyle As C1.Win.C1FlexGrid.CellStyle

            If Not MyGridControl.Styles(StyleName) Is Nothing Then
                FixedStyle = MyGridControl.Styles(StyleName)
            Else
                FixedStyle = MyGridControl.Styles.Add(StyleName)
                FixedStyle.Font = New Font(MyGridControl.Font, FontStyle.Regular)
                FixedStyle.BackColor = Color.SteelBlue
                FixedStyle.ForeColor = Color.White
                FixedStyle.TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter

            End If

            Return FixedStyle

        End Function
    End Class

End Namespace
