' Re-applies a table style to the query result grid, then re-applies the grid's current results
' mode. SetTableStyle_A first syncs the header lengths. It then resets every grid cell style and
' loads each named style from the string in IQueryTableStyle. Next it rebuilds the per-measure
' styles from the new data style, with minimum and maximum colours for measures that have
' exceptions. It finishes with transparency, mini graphs and auto-sizing. After that it calls
' SetTableExtendedTableProperties_Apply_On_CPTS, but only when no mini graph is active. That call
' picks the mode handler from the row and column counts, the display mode and the subtotal view
' flags. Both methods share GridQueryResults, GridQueryControl, QueryTableResult, IQueryTableStyle
' and MiniGraph, and the first one clears setByZoom when it finishes.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.Interop
Imports System.Runtime.InteropServices
Imports C1.Win.C1FlexGrid
Imports System.Data.OleDb
Imports System.Xml.XPath


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' Only ItemName is read from MyTableStyle, and only when it is not Nothing. IsItTableStyle =
    ''' True adds auto-sizing (when no mini graph is active), a full grid repaint and turning Redraw
    ''' back on at the end of the styling block. Any exception inside the Try is caught and dropped,
    ''' so the steps after it still run: results mode or redraw, cursor reset and setByZoom.
    ''' </summary>
    Public Sub SetTableStyle_A(ByRef MyTableStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTableSetting, Optional ByVal IsItTableStyle As Boolean = False)
        ' Fixed at True here. So the data style string comes from IQueryTableStyle, and styles
        ' with measure, minimum or maximum suffixes are cleared and rebuilt below.
        Dim UseStyleDefinition As Boolean = True
        Try
            ' The wait cursor is put back to Default after the Try block, so it is restored even
            ' when an exception stops the styling part way.
            Me.GridQueryResults.Cursor = Cursors.WaitCursor
            ' Headers are repainted only when the stored length differs from the style's length. A
            ' style with unchanged header lengths skips both repaints.
            If Me.QueryTableResult.TableRowHeaderLength <> Me.IQueryTableStyle.QueryTableRowHeaderLength Then
                Me.QueryTableResult.TableRowHeaderLength = Me.IQueryTableStyle.QueryTableRowHeaderLength
                Me.QueryTableResult.RepaintRowHeaders(Me.GridQueryControl, "")
            End If
            ' Same check for column headers, done apart from the rows so that a style changing
            ' only one axis repaints only that axis.
            If Me.QueryTableResult.TableColumnHeaderLength <> Me.IQueryTableStyle.QueryTableColumnHeaderLength Then
                Me.QueryTableResult.TableColumnHeaderLength = Me.IQueryTableStyle.QueryTableColumnHeaderLength
                Me.QueryTableResult.RepaintColumnHeaders(Me.GridQueryControl, "")
            End If
            With Me.GridQueryResults
                ' Redraw stays off while dozens of styles change, so the grid does not repaint
                ' after each one. Inside this method it comes back on only in the IsItTableStyle
                ' block or, after the Try, when a mini graph is active.
                .Redraw = False
                Dim myDataStyle As String
                ' The data style string is picked before the clearing loop below. The other branch
                ' would read DataStyle from the grid, and that loop then clears it.
                If UseStyleDefinition = False Then
                    myDataStyle = Me.GridQueryResults.Styles("DataStyle").BuildString
                Else
                    myDataStyle = Me.IQueryTableStyle.QueryTableDataStyle
                End If
                ' Walks the styles from the last index down to index 21 and applies the font size
                ' to each by name. With 25 styles this visits indices 24, 23, 22 and 21, which is
                ' four calls. With 21 or fewer styles the loop does nothing.
                For fc As Integer = Me.GridQueryControl.Styles.Count - 1 To 21 Step -1
                    Set_Font_Size(Me.GridQueryControl.Styles(fc).Name)
                Next
                'clear de todos os styles
                Dim mystyle As CellStyle
                ' Every style is cleared here, because UseStyleDefinition is True, so the measure,
                ' minimum and maximum styles are cleared too. ParseString below therefore starts
                ' from an empty style, and nothing from the previous table style stays behind.
                For Each mystyle In Me.GridQueryResults.Styles
                    If mystyle.Name.Contains("_MeasureStyle") Or mystyle.Name.Contains("_MINIMUM") Or mystyle.Name.Contains("_MAXIMUM") Then
                        If UseStyleDefinition = True Then
                            'set by clear???????????????????????????????? this will destroy the measures style set by clear but....
                            mystyle.Clear()
                        End If
                    Else
                        mystyle.Clear()
                    End If
                Next
                ' Each block follows one pattern: skip a style the grid does not hold, parse the
                ' matching string from IQueryTableStyle into it, then reapply the font size. The
                ' font size call must come after ParseString, or the parsed string would set the
                ' font last.
                If Not Me.GridQueryResults.Styles("TableColumnHeaderStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("TableColumnHeaderStyle").ParseString(Me.IQueryTableStyle.QueryTableColumnHeaderStyle)
                    Set_Font_Size("TableColumnHeaderStyle")
                End If
                If Not Me.GridQueryResults.Styles("TableRowHeaderStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("TableRowHeaderStyle").ParseString(Me.IQueryTableStyle.QueryTableRowHeaderStyle)
                    Set_Font_Size("TableRowHeaderStyle")
                End If
                If Not Me.GridQueryResults.Styles("DataStyle") Is Nothing Then
                    ' DataStyle takes myDataStyle rather than reading IQueryTableStyle directly.
                    ' Its final string, font size included, becomes the base for every measure
                    ' style below.
                    Me.GridQueryResults.Styles("DataStyle").ParseString(myDataStyle)
                    Set_Font_Size("DataStyle")
                End If
                If Not Me.GridQueryResults.Styles("TableExtraColumnHeaderStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("TableExtraColumnHeaderStyle").ParseString(Me.IQueryTableStyle.QueryTableExtraColumnHeaderStyle)
                    Set_Font_Size("TableExtraColumnHeaderStyle")
                End If
                If Not Me.GridQueryResults.Styles("TableExtraRowHeaderStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("TableExtraRowHeaderStyle").ParseString(Me.IQueryTableStyle.QueryTableExtraRowHeaderStyle)
                    Set_Font_Size("TableExtraRowHeaderStyle")
                End If
                If Not Me.GridQueryResults.Styles("EmptyArea") Is Nothing Then
                    Me.GridQueryResults.Styles("EmptyArea").ParseString(Me.IQueryTableStyle.QueryTableEmptyAreaStyle)
                    Set_Font_Size("EmptyArea")
                End If
                If Not Me.GridQueryResults.Styles("QueryPercentInSeriesBottomStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryPercentInSeriesBottomStyle").ParseString(Me.IQueryTableStyle.QueryPercentInSeriesBottomStyle)
                    Set_Font_Size("QueryPercentInSeriesBottomStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryPercentInSeriesRightBottomStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryPercentInSeriesRightBottomStyle").ParseString(Me.IQueryTableStyle.QueryPercentInSeriesRightBottomStyle)
                    Set_Font_Size("QueryPercentInSeriesRightBottomStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryPercentInSeriesRightStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryPercentInSeriesRightStyle").ParseString(Me.IQueryTableStyle.QueryPercentInSeriesRightStyle)
                    Set_Font_Size("QueryPercentInSeriesRightStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryPercentInSetBottomStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryPercentInSetBottomStyle").ParseString(Me.IQueryTableStyle.QueryPercentInSetBottomStyle)
                    Set_Font_Size("QueryPercentInSetBottomStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryPercentInSetRightBottomStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryPercentInSetRightBottomStyle").ParseString(Me.IQueryTableStyle.QueryPercentInSetRightBottomStyle)
                    Set_Font_Size("QueryPercentInSetRightBottomStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryPercentInSetRightStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryPercentInSetRightStyle").ParseString(Me.IQueryTableStyle.QueryPercentInSetRightStyle)
                    Set_Font_Size("QueryPercentInSetRightStyle")
                End If
                If Not Me.GridQueryResults.Styles("QuerySumsBottomStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QuerySumsBottomStyle").ParseString(Me.IQueryTableStyle.QuerySumsBottomStyle)
                    Set_Font_Size("QuerySumsBottomStyle")
                End If
                If Not Me.GridQueryResults.Styles("QuerySumsRightBottomStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QuerySumsRightBottomStyle").ParseString(Me.IQueryTableStyle.QuerySumsRightBottomStyle)
                    Set_Font_Size("QuerySumsRightBottomStyle")
                End If
                If Not Me.GridQueryResults.Styles("QuerySumsRightStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QuerySumsRightStyle").ParseString(Me.IQueryTableStyle.QuerySumsRightStyle)
                    Set_Font_Size("QuerySumsRightStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryMaxStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryMaxStyle").ParseString(Me.IQueryTableStyle.QueryMaxStyle)
                    Set_Font_Size("QueryMaxStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryMinStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryMinStyle").ParseString(Me.IQueryTableStyle.QueryMinStyle)
                    Set_Font_Size("QueryMinStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryAverageBottomStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryAverageBottomStyle").ParseString(Me.IQueryTableStyle.QueryAverageBottomStyle)
                    Set_Font_Size("QueryAverageBottomStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryAverageRightBottomStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryAverageRightBottomStyle").ParseString(Me.IQueryTableStyle.QueryAverageRightBottomStyle)
                    Set_Font_Size("QueryAverageRightBottomStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryAverageRightStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryAverageRightStyle").ParseString(Me.IQueryTableStyle.QueryAverageRightStyle)
                    Set_Font_Size("QueryAverageRightStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryRankBottomStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryRankBottomStyle").ParseString(Me.IQueryTableStyle.QueryRankBottomStyle)
                    Set_Font_Size("QueryRankBottomStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryRankRightBottomStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryRankRightBottomStyle").ParseString(Me.IQueryTableStyle.QueryRankRightBottomStyle)
                    Set_Font_Size("QueryRankRightBottomStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryRankRightStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryRankRightStyle").ParseString(Me.IQueryTableStyle.QueryRankRightStyle)
                    Set_Font_Size("QueryRankRightStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryDifferenceBottomStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryDifferenceBottomStyle").ParseString(Me.IQueryTableStyle.QueryDifferenceBottomStyle)
                    Set_Font_Size("QueryDifferenceBottomStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryDifferenceRightBottomStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryDifferenceRightBottomStyle").ParseString(Me.IQueryTableStyle.QueryDifferenceRightBottomStyle)
                    Set_Font_Size("QueryDifferenceRightBottomStyle")
                End If
                If Not Me.GridQueryResults.Styles("QueryDifferenceRightStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QueryDifferenceRightStyle").ParseString(Me.IQueryTableStyle.QueryDifferenceRightStyle)
                    Set_Font_Size("QueryDifferenceRightStyle")
                End If
                If Not Me.GridQueryResults.Styles("QuerySubtotalStyle") Is Nothing Then
                    Me.GridQueryResults.Styles("QuerySubtotalStyle").ParseString(Me.IQueryTableStyle.QuerySubtotalStyle)
                    Set_Font_Size("QuerySubtotalStyle")
                End If
                ' QuerySubtotalStyle1 is parsed from the same QuerySubtotalStyle string, so both
                ' subtotal styles look the same after a restyle.
                If Not Me.GridQueryResults.Styles("QuerySubtotalStyle1") Is Nothing Then
                    Me.GridQueryResults.Styles("QuerySubtotalStyle1").ParseString(Me.IQueryTableStyle.QuerySubtotalStyle)
                    Set_Font_Size("QuerySubtotalStyle1")
                End If
                If UseStyleDefinition = True Then
                    ' The data style is captured only after it has been parsed and font-sized.
                    ' Every measure style rebuilt in the loop then starts from the new data look,
                    ' not the old one.
                    Dim CSDataStyle As CellStyle = CType(Me.GridQueryResults.Styles("DataStyle"), CellStyle)
                    Dim DataStyleString As String = CSDataStyle.BuildString

                    ' The order is remove, then add, then prepare, all on IQueryTableStyle for the
                    ' current QueryMeasures. It runs before the loop below reads the grid styles
                    ' by measure caption.
                    Me.IQueryTableStyle.RemoveMeasureStyle(True)

                    Me.IQueryTableStyle.AddMeasureStyles(Me.QueryTableResult.QueryMeasures)
                    Me.IQueryTableStyle.PrepareMeasureStyles(Me.QueryTableResult.QueryMeasures)
                    Dim cs As CellStyle
                    Dim m As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure
                    Dim strMeasureCaption As String
                    For Each cs In Me.GridQueryResults.Styles
                        ' Strips the three suffixes to get a caption to look up. For example,
                        ' "Sales_MINIMUM", "Sales_MAXIMUM" and "Sales_MeasureStyle" all give
                        ' "Sales". A name with no suffix, such as "DataStyle", is looked up
                        ' unchanged.
                        strMeasureCaption = cs.Name.Replace("_MINIMUM", "").Replace("_MAXIMUM", "").Replace("_MeasureStyle", "")
                        ' Each measure style is reset to the data style, whether or not its
                        ' measure has an exception.
                        If cs.Name.Contains("_MeasureStyle") Then
                            cs.Clear()
                            cs.ParseString(DataStyleString) 'CLEAR THE CELLSTYLE AND SET THE DEFAULT
                        End If
                        ' The lookup runs for every style, not just the suffixed ones. Any style
                        ' whose stripped name matches the caption of a measure with an exception
                        ' is reset to the data style.
                        m = Me.QueryTableResult.QueryMeasures.GetByCaption(strMeasureCaption)
                        ' For a measure with an exception, the style is reset to the data style
                        ' once more. Then only the _MINIMUM and _MAXIMUM variants get the
                        ' measure's back and fore colours, and _MeasureStyle keeps the plain data
                        ' look.
                        If Not m Is Nothing AndAlso m.IsExceptionDefined = True Then
                            cs.Clear()
                            cs.ParseString(DataStyleString)
                            If cs.Name.Contains("_MINIMUM") Then
                                cs.BackColor = m.MinimumBackColor
                                cs.ForeColor = m.MinimumForeColor
                            ElseIf cs.Name.Contains("_MAXIMUM") Then
                                cs.BackColor = m.MaximumBackColor
                                cs.ForeColor = m.MaximumForeColor
                            End If
                        End If
                    Next
                End If

                ' Transparency is applied by the table style's item name. A Nothing table style
                ' skips this step.
                If Not MyTableStyle Is Nothing Then
                    Me.SetTableStyleTransparent(MyTableStyle.ItemName)
                End If
                ' With a mini graph active, the Display configuration of each measure is
                ' collected, skipping measures whose Display is Nothing. The list goes to
                ' SetMiniGraph, and then the column widths are fixed, so the auto-sizing below is
                ' skipped for mini graphs.
                If Me.MiniGraph.Active = True Then
                    Dim az As New List(Of GarroTix.MiniGraph.IMiniGraphConfiguration)

                    For Each itm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In Me.QueryTableResult.QueryMeasures
                        If Not itm.Display Is Nothing Then
                            az.Add(itm.Display)
                        End If
                    Next
                    Me.SetMiniGraph(az, False)
                    Me.SetTableExtendedTableProperties_SetFixColumnWidth(True)
                End If 'AUTO SIZE THE COLS ON THE FIRST CREATION
                ' Auto-sizing runs only for a table style apply without a mini graph. So fixed
                ' mini graph widths are never overwritten. The repaint and Redraw = True here are
                ' the only place this block turns drawing back on.
                If IsItTableStyle = True Then
                    If Me.MiniGraph.Active = False Then
                        .AutoSizeCols()
                        .AutoSizeRows()
                    End If
                    Me.QueryTableResult.RepaintGrid(Me.GridQueryControl, "")
                    .Redraw = True
                End If
            End With
        Catch ex As Exception
        End Try

        ' Without a mini graph, the current results mode is re-applied through the method below,
        ' because clearing the styles above wiped the mode's cell formatting. With a mini graph,
        ' only drawing is turned back on.
        If Me.MiniGraph.Active = False Then
            Me.SetTableExtendedTableProperties_Apply_On_CPTS()
        Else
            Me.GridQueryResults.Redraw = True
        End If
        Me.GridQueryResults.Cursor = Cursors.Default
        ' Cleared at the end of every call that reaches this line, whatever path the styling took.
        setByZoom = False
    End Sub


    ''' <summary>
    ''' Re-applies QueryTableResult.ResultsMode to the grid. In a subtotal view, current or
    ''' previous, it calls the matching menu handler with Me as sender and Nothing as arguments.
    ''' Otherwise it calls SetTableResultsMode_TableExtended on the grid directly and then fixes the
    ''' column widths.
    ''' </summary>
    Public Sub SetTableExtendedTableProperties_Apply_On_CPTS()
        Dim CanUpdtTEV As Boolean
        Dim CurrDM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum = Me.QueryTableResult.DisplayMode
        Dim CurrentMiningResultsMode As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum = Me.QueryTableResult.ResultsMode
        ' True when both rows and columns are at most 250, or when the display mode is not Text.
        ' For example, 300 rows and 10 columns in Text mode gives False, while the same grid in
        ' any other mode gives True.
        CanUpdtTEV = (((Me.QueryTableResult.RowCount <= 250 And Me.QueryTableResult.ColumnCount <= 250) Or Not CurrDM = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.Text))
        If CanUpdtTEV Then
            ' The subtotal check uses both the current and the previous view flag. A grid that has
            ' just left a subtotal view still goes through the menu handlers instead of the direct
            ' call.
            If (Me.QueryTableResult.IsNormalPlusSubTotalView Or Me.QueryTableResult.IsNormalPlusSubTotalView_PreviousView) Then
                ' A results mode with no Case here falls through with no call, and the grid keeps
                ' the formatting it has.
                Select Case CurrentMiningResultsMode
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.Average
                        Me.OnMenuTableResultsDisplayAverage(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.Difference
                        Me.OnMenuTableResultsDisplayDifference(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.DissipationInSet
                        Me.OnMenuTableResultsDisplayDissipationInSet(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.MaxMin
                        Me.OnMenuTableResultsDisplayMaxMin(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.None
                        Me.OnMenuTableResultsDisplayQueryResults(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.PercentSeries
                        Me.OnMenuTableResultsDisplayPercentSeries(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.PercentSet
                        Me.OnMenuTableResultsDisplayPercentSet(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.NormalSubTotal
                        Me.OnMenuTableResultsDisplayNormalSubTotal(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.Rank
                        Me.OnMenuTableResultsDisplayRank(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.SumsBoth
                        Me.OnMenuTableResultsDisplaySumsBoth(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.SumsBottom
                        Me.OnMenuTableResultsDisplaySumsBottom(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.SumsRight
                        Me.OnMenuTableResultsDisplaySumsRight(Me, Nothing)
                End Select
            Else
                ' In this branch both image list arguments are Nothing. Only the branch for large
                ' grids in Text mode passes the KPI image lists.
                Me.QueryTableResult.SetTableResultsMode_TableExtended(Me.GridQueryControl, CurrentMiningResultsMode, Nothing, Nothing)
                ' Column widths are fixed after the mode is applied, so the widths match the
                ' layout the mode call produced.
                Me.SetTableExtendedTableProperties_SetFixColumnWidth(True)
            End If
        Else
            ' Same dispatch by results mode as above, used when the grid is over 250 rows or
            ' columns and in Text mode.
            If (Me.QueryTableResult.IsNormalPlusSubTotalView Or Me.QueryTableResult.IsNormalPlusSubTotalView_PreviousView) Then
                Select Case CurrentMiningResultsMode
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.Average
                        Me.OnMenuTableResultsDisplayAverage(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.Difference
                        Me.OnMenuTableResultsDisplayDifference(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.DissipationInSet
                        Me.OnMenuTableResultsDisplayDissipationInSet(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.MaxMin
                        Me.OnMenuTableResultsDisplayMaxMin(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.None
                        Me.OnMenuTableResultsDisplayQueryResults(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.PercentSeries
                        Me.OnMenuTableResultsDisplayPercentSeries(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.PercentSet
                        Me.OnMenuTableResultsDisplayPercentSet(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.Rank
                        Me.OnMenuTableResultsDisplayRank(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.NormalSubTotal
                        Me.OnMenuTableResultsDisplayNormalSubTotal(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.SumsBoth
                        Me.OnMenuTableResultsDisplaySumsBoth(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.SumsBottom
                        Me.OnMenuTableResultsDisplaySumsBottom(Me, Nothing)
                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.SumsRight
                        Me.OnMenuTableResultsDisplaySumsRight(Me, Nothing)
                End Select
            Else
                ' Here the 16 and 32 pixel KPI image lists are passed to the direct call, unlike
                ' the branch above.
                Me.QueryTableResult.SetTableResultsMode_TableExtended(Me.GridQueryControl, CurrentMiningResultsMode, Me.ImageList16KPI, Me.ImageList32KPI)
                Me.SetTableExtendedTableProperties_SetFixColumnWidth(True)
            End If
        End If
    End Sub 'SetTableExtendedTableProperties_Apply_On_CPTS

End Class

End Namespace
