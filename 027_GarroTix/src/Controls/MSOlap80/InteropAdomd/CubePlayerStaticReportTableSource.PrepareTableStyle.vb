' Rebuilds the set of named cell styles on the GridQueryResults grid that the static table report
' uses, and keeps a reference to each one in an mvar field. PrepareTableStyle first removes every
' named style it is about to create, then adds each one again and sets its font, colours,
' alignment and, for the header and data styles, its border colour. Each font is built from the
' grid's current font, so a font change on the grid reaches these styles only when the method runs
' again. The method ends by setting the row-header and column-header length counters back to zero.
Imports C1.Win.C1FlexGrid

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerStaticReportTableSource
        Inherits CubePlayerStaticReportBaseSource

#Region " Methods "

        ''' <summary>
        ''' Overrides the base-class step that sets up table styling. The order is: remove the old
        ''' styles, add the new ones, then reset the two length counters. The fields it assigns here
        ''' are the same style objects that are registered in GridQueryResults.Styles under the
        ''' matching names.
        ''' </summary>
        Protected Overrides Sub PrepareTableStyle()

            Dim mvarBackColor As Color

            ' Each lookup by name yields Nothing when the grid has no style of that name, so every
            ' removal is guarded. This lets the method run on a new grid as well as on one that
            ' has already been styled. Removing first means each later Styles.Add call creates a
            ' new style, rather than using one that keeps settings from an earlier run.
            If Not GridQueryResults.Styles("TableRowHeaderStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("TableRowHeaderStyle")
            End If
            If Not GridQueryResults.Styles("TableColumnHeaderStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("TableColumnHeaderStyle")
            End If
            If Not GridQueryResults.Styles("DataStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("DataStyle")
            End If
            If Not GridQueryResults.Styles("TableExtraRowHeaderStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("TableExtraRowHeaderStyle")
            End If
            If Not GridQueryResults.Styles("TableExtraColumnHeaderStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("TableExtraColumnHeaderStyle")
            End If
            If Not GridQueryResults.Styles("QuerySumsRightStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QuerySumsRightStyle")
            End If
            If Not GridQueryResults.Styles("QuerySumsBottomStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QuerySumsBottomStyle")
            End If
            If Not GridQueryResults.Styles("QuerySumsRightBottomStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QuerySumsRightBottomStyle")
            End If
            If Not GridQueryResults.Styles("QueryPercentInSetRightStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryPercentInSetRightStyle")
            End If
            If Not GridQueryResults.Styles("QueryPercentInSetBottomStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryPercentInSetBottomStyle")
            End If
            If Not GridQueryResults.Styles("QueryPercentInSetRightBottomStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryPercentInSetRightBottomStyle")
            End If
            If Not GridQueryResults.Styles("QueryPercentInSeriesRightStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryPercentInSeriesRightStyle")
            End If
            If Not GridQueryResults.Styles("QueryPercentInSeriesBottomStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryPercentInSeriesBottomStyle")
            End If
            If Not GridQueryResults.Styles("QueryPercentInSeriesRightBottomStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryPercentInSeriesRightBottomStyle")
            End If
            If Not GridQueryResults.Styles("QueryMaxStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryMaxStyle")
            End If
            If Not GridQueryResults.Styles("QueryMinStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryMinStyle")
            End If
            If Not GridQueryResults.Styles("QueryAverageRightStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryAverageRightStyle")
            End If
            If Not GridQueryResults.Styles("QueryAverageBottomStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryAverageBottomStyle")
            End If
            If Not GridQueryResults.Styles("QueryAverageRightBottomStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryAverageRightBottomStyle")
            End If
            If Not GridQueryResults.Styles("QueryRankRightStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryRankRightStyle")
            End If
            If Not GridQueryResults.Styles("QueryRankBottomStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryRankBottomStyle")
            End If
            If Not GridQueryResults.Styles("QueryRankRightBottomStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryRankRightBottomStyle")
            End If
            If Not GridQueryResults.Styles("QueryDifferenceRightStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryDifferenceRightStyle")
            End If
            If Not GridQueryResults.Styles("QueryDifferenceBottomStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryDifferenceBottomStyle")
            End If
            If Not GridQueryResults.Styles("QueryDifferenceRightBottomStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QueryDifferenceRightBottomStyle")
            End If
            ' The subtotal style is removed and added under the same spelling,
            ' "QuerySubtotalStyle". If one of the two names is changed, the other must change with
            ' it, or styles from earlier runs will stay in the grid.
            If Not GridQueryResults.Styles("QuerySubtotalStyle") Is Nothing Then
                GridQueryResults.Styles.Remove("QuerySubtotalStyle")
            End If

            ' Header and data styles use Regular weight, while the summary styles further down use
            ' Bold. Because each Font is a new object built from GridQueryResults.Font, all styles
            ' share the grid's font family and size.
            mvarQueryTableRowHeaderStyle = GridQueryResults.Styles.Add("TableRowHeaderStyle")
            mvarQueryTableRowHeaderStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mvarQueryTableRowHeaderStyle.BackColor = SystemColors.ControlLight
            mvarQueryTableRowHeaderStyle.ForeColor = SystemColors.ControlText
            ' Row-header text is centred, while column-header text is left-aligned, as the next
            ' style shows.
            mvarQueryTableRowHeaderStyle.TextAlign = TextAlignEnum.CenterCenter
            ' The header styles and the data style set a border colour, but the summary, max, min
            ' and subtotal styles set none, so those keep whatever border Styles.Add gives them.
            mvarQueryTableRowHeaderStyle.Border.Color = SystemColors.ControlDark

            mvarQueryTableColumnHeaderStyle = GridQueryResults.Styles.Add("TableColumnHeaderStyle")
            mvarQueryTableColumnHeaderStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mvarQueryTableColumnHeaderStyle.BackColor = SystemColors.ControlLight
            mvarQueryTableColumnHeaderStyle.ForeColor = SystemColors.ControlText
            mvarQueryTableColumnHeaderStyle.TextAlign = TextAlignEnum.LeftCenter
            mvarQueryTableColumnHeaderStyle.Border.Color = SystemColors.ControlDark

            ' Data cells have a white background and right-aligned text so that numbers line up.
            ' The border uses SystemColors.Control, which is lighter than the ControlDark used on
            ' the headers.
            mvarQueryTableDataStyle = GridQueryResults.Styles.Add("DataStyle")
            mvarQueryTableDataStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mvarQueryTableDataStyle.BackColor = Color.White
            mvarQueryTableDataStyle.ForeColor = SystemColors.ControlText
            mvarQueryTableDataStyle.TextAlign = TextAlignEnum.RightCenter
            mvarQueryTableDataStyle.Border.Color = SystemColors.Control

            ' EmptyArea is a built-in grid style, so it is taken as it is rather than removed and
            ' added. It is never part of the removal list, and the settings below change the
            ' grid's own empty-area style directly.
            mvarQueryTableEmptyAreaStyle = GridQueryResults.Styles.EmptyArea
            mvarQueryTableEmptyAreaStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mvarQueryTableEmptyAreaStyle.BackColor = SystemColors.ControlLight
            mvarQueryTableEmptyAreaStyle.ForeColor = SystemColors.ControlText
            mvarQueryTableEmptyAreaStyle.TextAlign = TextAlignEnum.CenterCenter

            ' The extra row header has the same yellow background and black text as the bottom
            ' summary styles below, so it matches the summary row it goes with.
            mvarQueryTableExtraRowHeaderStyle = GridQueryResults.Styles.Add("TableExtraRowHeaderStyle")
            mvarQueryTableExtraRowHeaderStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mvarQueryTableExtraRowHeaderStyle.BackColor = Color.Yellow
            mvarQueryTableExtraRowHeaderStyle.ForeColor = Color.Black
            mvarQueryTableExtraRowHeaderStyle.TextAlign = TextAlignEnum.CenterCenter
            mvarQueryTableExtraRowHeaderStyle.Border.Color = SystemColors.ControlDark

            ' The extra column header has the same steel-blue background and white text as the
            ' right-side summary styles below, so it matches the summary column it goes with.
            mvarQueryTableExtraColumnHeaderStyle = GridQueryResults.Styles.Add("TableExtraColumnHeaderStyle")
            mvarQueryTableExtraColumnHeaderStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mvarQueryTableExtraColumnHeaderStyle.BackColor = Color.SteelBlue
            mvarQueryTableExtraColumnHeaderStyle.ForeColor = Color.White
            mvarQueryTableExtraColumnHeaderStyle.Border.Color = SystemColors.ControlDark
            mvarQueryTableExtraColumnHeaderStyle.TextAlign = TextAlignEnum.LeftCenter
            ' With no trimming and WordWrap set to True, long extra-column captions wrap onto more
            ' lines instead of being cut short.
            mvarQueryTableExtraColumnHeaderStyle.Trimming = StringTrimming.None
            mvarQueryTableExtraColumnHeaderStyle.WordWrap = True
            mvarQueryTableExtraColumnHeaderStyle.Border.Color = SystemColors.ControlDark

            ' The styles ending in Bottom (sums, percent in set, percent in series, average, rank
            ' and difference) all use bold black text on yellow, aligned right. Only the named
            ' measure differs, so a cell's look shows where it sits, not which calculation it
            ' holds.
            mvarQuerySumsBottomStyle = GridQueryResults.Styles.Add("QuerySumsBottomStyle")
            mvarQuerySumsBottomStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQuerySumsBottomStyle.BackColor = Color.Yellow
            mvarQuerySumsBottomStyle.ForeColor = Color.Black
            mvarQuerySumsBottomStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryPercentInSetBottomStyle = GridQueryResults.Styles.Add("QueryPercentInSetBottomStyle")
            mvarQueryPercentInSetBottomStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryPercentInSetBottomStyle.BackColor = Color.Yellow
            mvarQueryPercentInSetBottomStyle.ForeColor = Color.Black
            mvarQueryPercentInSetBottomStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryPercentInSeriesBottomStyle = GridQueryResults.Styles.Add("QueryPercentInSeriesBottomStyle")
            mvarQueryPercentInSeriesBottomStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryPercentInSeriesBottomStyle.BackColor = Color.Yellow
            mvarQueryPercentInSeriesBottomStyle.ForeColor = Color.Black
            mvarQueryPercentInSeriesBottomStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryAverageBottomStyle = GridQueryResults.Styles.Add("QueryAverageBottomStyle")
            mvarQueryAverageBottomStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryAverageBottomStyle.BackColor = Color.Yellow
            mvarQueryAverageBottomStyle.ForeColor = Color.Black
            mvarQueryAverageBottomStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryRankBottomStyle = GridQueryResults.Styles.Add("QueryRankBottomStyle")
            mvarQueryRankBottomStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryRankBottomStyle.BackColor = Color.Yellow
            mvarQueryRankBottomStyle.ForeColor = Color.Black
            mvarQueryRankBottomStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryDifferenceBottomStyle = GridQueryResults.Styles.Add("QueryDifferenceBottomStyle")
            mvarQueryDifferenceBottomStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryDifferenceBottomStyle.BackColor = Color.Yellow
            mvarQueryDifferenceBottomStyle.ForeColor = Color.Black
            mvarQueryDifferenceBottomStyle.TextAlign = TextAlignEnum.RightCenter

            ' The styles ending in Right use bold white text on steel blue, aligned right. The
            ' same colours are used by the RightBottom styles, so where a right-hand column and a
            ' bottom row cross, the cell looks like part of the right-hand column, not the yellow
            ' bottom row.
            mvarQuerySumsRightStyle = GridQueryResults.Styles.Add("QuerySumsRightStyle")
            mvarQuerySumsRightStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQuerySumsRightStyle.BackColor = Color.SteelBlue
            mvarQuerySumsRightStyle.ForeColor = Color.White
            mvarQuerySumsRightStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryPercentInSetRightStyle = GridQueryResults.Styles.Add("QueryPercentInSetRightStyle")
            mvarQueryPercentInSetRightStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryPercentInSetRightStyle.BackColor = Color.SteelBlue
            mvarQueryPercentInSetRightStyle.ForeColor = Color.White
            mvarQueryPercentInSetRightStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryPercentInSeriesRightStyle = GridQueryResults.Styles.Add("QueryPercentInSeriesRightStyle")
            mvarQueryPercentInSeriesRightStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryPercentInSeriesRightStyle.BackColor = Color.SteelBlue
            mvarQueryPercentInSeriesRightStyle.ForeColor = Color.White
            mvarQueryPercentInSeriesRightStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryAverageRightStyle = GridQueryResults.Styles.Add("QueryAverageRightStyle")
            mvarQueryAverageRightStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryAverageRightStyle.BackColor = Color.SteelBlue
            mvarQueryAverageRightStyle.ForeColor = Color.White
            mvarQueryAverageRightStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryRankRightStyle = GridQueryResults.Styles.Add("QueryRankRightStyle")
            mvarQueryRankRightStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryRankRightStyle.BackColor = Color.SteelBlue
            mvarQueryRankRightStyle.ForeColor = Color.White
            mvarQueryRankRightStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryDifferenceRightStyle = GridQueryResults.Styles.Add("QueryDifferenceRightStyle")
            mvarQueryDifferenceRightStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryDifferenceRightStyle.BackColor = Color.SteelBlue
            mvarQueryDifferenceRightStyle.ForeColor = Color.White
            mvarQueryDifferenceRightStyle.TextAlign = TextAlignEnum.RightCenter

            ' The RightBottom styles are for cells where a right-hand column and a bottom row of
            ' the same kind meet. Any change to the Right colours has to be copied here by hand,
            ' or the corner cells will stop matching.
            mvarQuerySumsRightBottomStyle = GridQueryResults.Styles.Add("QuerySumsRightBottomStyle")
            mvarQuerySumsRightBottomStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQuerySumsRightBottomStyle.BackColor = Color.SteelBlue
            mvarQuerySumsRightBottomStyle.ForeColor = Color.White
            mvarQuerySumsRightBottomStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryPercentInSetRightBottomStyle = GridQueryResults.Styles.Add("QueryPercentInSetRightBottomStyle")
            mvarQueryPercentInSetRightBottomStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryPercentInSetRightBottomStyle.BackColor = Color.SteelBlue
            mvarQueryPercentInSetRightBottomStyle.ForeColor = Color.White
            mvarQueryPercentInSetRightBottomStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryPercentInSeriesRightBottomStyle = GridQueryResults.Styles.Add("QueryPercentInSeriesRightBottomStyle")
            mvarQueryPercentInSeriesRightBottomStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryPercentInSeriesRightBottomStyle.BackColor = Color.SteelBlue
            mvarQueryPercentInSeriesRightBottomStyle.ForeColor = Color.White
            mvarQueryPercentInSeriesRightBottomStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryAverageRightBottomStyle = GridQueryResults.Styles.Add("QueryAverageRightBottomStyle")
            mvarQueryAverageRightBottomStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryAverageRightBottomStyle.BackColor = Color.SteelBlue
            mvarQueryAverageRightBottomStyle.ForeColor = Color.White
            mvarQueryAverageRightBottomStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryRankRightBottomStyle = GridQueryResults.Styles.Add("QueryRankRightBottomStyle")
            mvarQueryRankRightBottomStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryRankRightBottomStyle.BackColor = Color.SteelBlue
            mvarQueryRankRightBottomStyle.ForeColor = Color.White
            mvarQueryRankRightBottomStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryDifferenceRightBottomStyle = GridQueryResults.Styles.Add("QueryDifferenceRightBottomStyle")
            mvarQueryDifferenceRightBottomStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryDifferenceRightBottomStyle.BackColor = Color.SteelBlue
            mvarQueryDifferenceRightBottomStyle.ForeColor = Color.White
            mvarQueryDifferenceRightBottomStyle.TextAlign = TextAlignEnum.RightCenter

            ' The maximum style uses white on red, and the minimum style just below uses white on
            ' blue. Both are bold and right-aligned like the other summary styles, so only the
            ' background sets them apart.
            mvarQueryMaxStyle = GridQueryResults.Styles.Add("QueryMaxStyle")
            mvarQueryMaxStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryMaxStyle.BackColor = Color.Red
            mvarQueryMaxStyle.ForeColor = Color.White
            mvarQueryMaxStyle.TextAlign = TextAlignEnum.RightCenter

            mvarQueryMinStyle = GridQueryResults.Styles.Add("QueryMinStyle")
            mvarQueryMinStyle.Font = New Font(GridQueryResults.Font, FontStyle.Bold)
            mvarQueryMinStyle.BackColor = Color.Blue
            mvarQueryMinStyle.ForeColor = Color.White
            mvarQueryMinStyle.TextAlign = TextAlignEnum.RightCenter

            ' The subtotal style is the only summary style with Regular weight and left-aligned
            ' text, on a honeydew background. This sets subtotal cells apart from both the bold
            ' totals and the plain data cells.
            mvarQuerySubTotalStyle = GridQueryResults.Styles.Add("QuerySubtotalStyle")
            mvarQuerySubTotalStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mvarQuerySubTotalStyle.BackColor = Color.Honeydew
            mvarQuerySubTotalStyle.ForeColor = Color.Black
            mvarQuerySubTotalStyle.TextAlign = TextAlignEnum.LeftCenter

            ' The row-header and column-header lengths are reset to zero each time the styles are
            ' rebuilt, so sizes measured for an earlier layout do not carry over into the new one.
            mvarQueryTableRowHeaderLength = 0
            mvarQueryTableColumnHeaderLength = 0

        End Sub

#End Region

    End Class

End Namespace
