' Builds the named C1FlexGrid cell styles that color a query result table, and extracts the
' leading segment of a dot-separated unique name. PrepareTableStyle first removes any styles in
' GridQueryResults.Styles that carry the names it is about to create, then adds them again and
' keeps each new style in an mvar field so other code in the class can assign them to cells. Every
' name removed at the top is added again further down, so after a call the collection holds one
' fresh style per name. It also restyles the grid's built-in EmptyArea style and resets the two
' header length fields to zero. The method does nothing until GridQueryResults exists, so it has
' to run after the grid is assigned.
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.WinForms.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdParser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdSolution

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements IQueryGridSyle

#Region "   Members (Public + Protected)"

#Region "   Coloring"


#End Region


#End Region

#Region "   Methods (Public + Protected)"

#Region "   Grid Coloring"

        ''' <summary>
        ''' Rebuilds the table coloring from scratch on each call: delete, re-add, configure, and
        ''' keep a reference in the matching mvar field. Overridable, so a derived source can
        ''' replace the palette. Any code holding a style object from an earlier call is left with
        ''' one that is no longer in the grid's collection, and must read the mvar field again after
        ''' this runs.
        ''' </summary>
        Protected Overridable Sub PrepareTableStyle()

            ' With no grid there is no style collection to change, so the method returns early and
            ' leaves every mvar style field as it was.
            If GridQueryResults Is Nothing Then Exit Sub

            ' Each name is looked up first and removed only when the lookup returns a style. On
            ' the first call none of these names exist, so every Remove is skipped. On later calls
            ' the old style goes away, so the Add calls below run on names that are no longer in
            ' the collection.
            If GridQueryResults.Styles("TableRowHeaderStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("TableRowHeaderStyle")
            End If

            If GridQueryResults.Styles("TableColumnHeaderStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("TableColumnHeaderStyle")
            End If

            If GridQueryResults.Styles("DataStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("DataStyle")
            End If

            If GridQueryResults.Styles("TableExtraRowHeaderStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("TableExtraRowHeaderStyle")
            End If

            If GridQueryResults.Styles("TableExtraColumnHeaderStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("TableExtraColumnHeaderStyle")
            End If

            If GridQueryResults.Styles("QuerySumsRightStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QuerySumsRightStyle")
            End If

            If GridQueryResults.Styles("QuerySumsBottomStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QuerySumsBottomStyle")
            End If

            If GridQueryResults.Styles("QuerySumsRightBottomStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QuerySumsRightBottomStyle")
            End If

            If GridQueryResults.Styles("QueryPercentInSetRightStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryPercentInSetRightStyle")
            End If

            If GridQueryResults.Styles("QueryPercentInSetBottomStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryPercentInSetBottomStyle")
            End If

            If GridQueryResults.Styles("QueryPercentInSetRightBottomStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryPercentInSetRightBottomStyle")
            End If

            If GridQueryResults.Styles("QueryPercentInSeriesRightStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryPercentInSeriesRightStyle")
            End If

            If GridQueryResults.Styles("QueryPercentInSeriesBottomStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryPercentInSeriesBottomStyle")
            End If

            If GridQueryResults.Styles("QueryPercentInSeriesRightBottomStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryPercentInSeriesRightBottomStyle")
            End If

            If GridQueryResults.Styles("QueryMaxStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryMaxStyle")
            End If

            If GridQueryResults.Styles("QueryMinStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryMinStyle")
            End If

            If GridQueryResults.Styles("QueryAverageRightStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryAverageRightStyle")
            End If

            If GridQueryResults.Styles("QueryAverageBottomStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryAverageBottomStyle")
            End If

            If GridQueryResults.Styles("QueryAverageRightBottomStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryAverageRightBottomStyle")
            End If

            If GridQueryResults.Styles("QueryRankRightStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryRankRightStyle")
            End If

            If GridQueryResults.Styles("QueryRankBottomStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryRankBottomStyle")
            End If

            If GridQueryResults.Styles("QueryRankRightBottomStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryRankRightBottomStyle")
            End If

            If GridQueryResults.Styles("QueryDifferenceRightStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryDifferenceRightStyle")
            End If

            If GridQueryResults.Styles("QueryDifferenceBottomStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryDifferenceBottomStyle")
            End If

            If GridQueryResults.Styles("QueryDifferenceRightBottomStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QueryDifferenceRightBottomStyle")
            End If

            If GridQueryResults.Styles("QuerySubtotalStyle") IsNot Nothing Then
                GridQueryResults.Styles.Remove("QuerySubtotalStyle")
            End If

            ' Each header and data style gets its font from the grid's current font with a fixed
            ' FontStyle. The font is copied at the time of the call, so if the grid font changes
            ' later the styles only follow it after this method runs again.
            mvarQueryTableRowHeaderStyle = GridQueryResults.Styles.Add("TableRowHeaderStyle")
            ' Regular weight for row headers. The summary styles further down use Bold, which is
            ' what sets totals apart from ordinary cells.
            mvarQueryTableRowHeaderStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mvarQueryTableRowHeaderStyle.BackColor = SystemColors.ControlLight
            mvarQueryTableRowHeaderStyle.ForeColor = SystemColors.ControlText
            ' Row headers are centered and column headers below are left aligned, so the two
            ' header kinds can be told apart even though they share the ControlLight background
            ' and ControlDark border.
            mvarQueryTableRowHeaderStyle.TextAlign = TextAlignEnum.CenterCenter
            mvarQueryTableRowHeaderStyle.Border.Color = SystemColors.ControlDark

            mvarQueryTableColumnHeaderStyle = GridQueryResults.Styles.Add("TableColumnHeaderStyle")
            mvarQueryTableColumnHeaderStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mvarQueryTableColumnHeaderStyle.BackColor = SystemColors.ControlLight
            mvarQueryTableColumnHeaderStyle.ForeColor = SystemColors.ControlText
            mvarQueryTableColumnHeaderStyle.TextAlign = TextAlignEnum.LeftCenter
            mvarQueryTableColumnHeaderStyle.Border.Color = SystemColors.ControlDark

            ' Data cells are right aligned on a white background with a lighter Control border
            ' than the headers, so numbers of different widths line up on their last digit.
            mvarQueryTableDataStyle = GridQueryResults.Styles.Add("DataStyle")
            mvarQueryTableDataStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mvarQueryTableDataStyle.BackColor = Color.White
            mvarQueryTableDataStyle.ForeColor = SystemColors.ControlText
            mvarQueryTableDataStyle.TextAlign = TextAlignEnum.RightCenter
            mvarQueryTableDataStyle.Border.Color = SystemColors.Control

            ' EmptyArea is the grid's built-in style for the space outside any cells. It is
            ' fetched rather than added, which is why it is not in the removal list above. Only
            ' its properties are changed here, with a fixed RGB background.
            mvarQueryTableEmptyAreaStyle = GridQueryResults.Styles.EmptyArea
            mvarQueryTableEmptyAreaStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mvarQueryTableEmptyAreaStyle.BackColor = Color.FromArgb(193, 219, 255)
            mvarQueryTableEmptyAreaStyle.ForeColor = SystemColors.ControlText
            mvarQueryTableEmptyAreaStyle.TextAlign = TextAlignEnum.CenterCenter

            ' The extra row header uses the same yellow background and black text as the Bottom
            ' summary styles below, so an extra header row and a bottom summary row share one
            ' color.
            mvarQueryTableExtraRowHeaderStyle = GridQueryResults.Styles.Add("TableExtraRowHeaderStyle")
            mvarQueryTableExtraRowHeaderStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mvarQueryTableExtraRowHeaderStyle.BackColor = Color.Yellow
            mvarQueryTableExtraRowHeaderStyle.ForeColor = Color.Black
            mvarQueryTableExtraRowHeaderStyle.TextAlign = TextAlignEnum.CenterCenter
            mvarQueryTableExtraRowHeaderStyle.Border.Color = SystemColors.ControlDark

            ' The extra column header uses SteelBlue with white text, the same pair as the Right
            ' and RightBottom summary styles, so extra column headers match the summary columns at
            ' the right edge.
            mvarQueryTableExtraColumnHeaderStyle = GridQueryResults.Styles.Add("TableExtraColumnHeaderStyle")
            mvarQueryTableExtraColumnHeaderStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mvarQueryTableExtraColumnHeaderStyle.BackColor = Color.SteelBlue
            mvarQueryTableExtraColumnHeaderStyle.ForeColor = Color.White
            mvarQueryTableExtraColumnHeaderStyle.Border.Color = SystemColors.ControlDark
            mvarQueryTableExtraColumnHeaderStyle.TextAlign = TextAlignEnum.LeftCenter
            ' Turning trimming off and word wrap on lets long column header captions break onto
            ' more lines instead of being cut off, provided the row is tall enough to show them.
            mvarQueryTableExtraColumnHeaderStyle.Trimming = StringTrimming.None
            mvarQueryTableExtraColumnHeaderStyle.WordWrap = True
            mvarQueryTableExtraColumnHeaderStyle.Border.Color = SystemColors.ControlDark

            ' Bottom group: sums, percent in set, percent in series, average, rank and difference.
            ' All six share bold text, a yellow background, black text and right alignment, so the
            ' bottom summary rows look the same whichever calculation filled them. If you add a
            ' new bottom calculation, add its name to the removal list too, or a second call may
            ' run into the style left over from the first.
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

            ' Right group: the same six calculations with SteelBlue and white, matching the extra
            ' column header.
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

            ' RightBottom styles use the Right group's SteelBlue and white rather than the Bottom
            ' group's yellow. So the cell where a right summary column meets a bottom summary row
            ' takes the column coloring.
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

            ' The subtotal style is the only summary style here with a regular font and left
            ' alignment. Its Honeydew background sets subtotal cells apart from both the yellow
            ' and the SteelBlue summary colors.
            mvarQuerySubTotalStyle = GridQueryResults.Styles.Add("QuerySubtotalStyle")
            mvarQuerySubTotalStyle.Font = New Font(GridQueryResults.Font, FontStyle.Regular)
            mvarQuerySubTotalStyle.BackColor = Color.Honeydew
            mvarQuerySubTotalStyle.ForeColor = Color.Black
            mvarQuerySubTotalStyle.TextAlign = TextAlignEnum.LeftCenter

            ' The max and min styles set a single cell apart with strong contrast: white bold text
            ' on red for the maximum and on blue for the minimum, both right aligned like data
            ' cells.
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

            ' Both header length fields go back to zero on every rebuild, so values worked out for
            ' an earlier grid layout do not carry into the next one.
            mvarQueryTableRowHeaderLength = 0
            mvarQueryTableColumnHeaderLength = 0

        End Sub

#End Region


#End Region

#Region "   Methods (Private + Friend)"

#Region "   Name managers"


        ''' <summary>
        ''' Returns the text before the first dot of a unique name, or the whole name when no cut
        ''' applies. For example, "[Time].[Year].[2004]" has its first dot at index 6, and Left(…,
        ''' 6) gives "[Time]". A Nothing argument raises NullReferenceException at the IndexOf call.
        ''' </summary>
        Private Function GetDimensionNameFromUniqueName(ByVal MyUniqueName As String) As String

            Dim mvarPosition As Integer
            Dim mvarResult As String = MyUniqueName

            ' IndexOf returns -1 when there is no dot, and only the first dot counts. Any later
            ' dots never affect the result.
            mvarPosition = mvarResult.IndexOf(".")
            ' The test is greater than zero, not greater than or equal. So a name starting with a
            ' dot, such as ".abc" (position 0), is returned whole rather than cut down to an empty
            ' string, and so is a name with no dot (position -1).
            If mvarPosition > 0 Then
                mvarResult = Microsoft.VisualBasic.Strings.Left(mvarResult, mvarPosition)
            Else
                mvarResult = MyUniqueName
            End If

            ' The result never includes the dot itself, because Left takes exactly mvarPosition
            ' characters and the dot sits at that zero-based index.
            Return (mvarResult)

        End Function

#End Region

#End Region

    End Class
End Namespace
