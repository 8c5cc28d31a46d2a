' Handles the table view's menus for a static OLAP query report shown in a C1FlexGrid. It picks a
' subtotals grouping column, builds filter and isolate popup entries for header cells, and
' switches the display mode and the results mode. Every menu handler reads the shared
' QueryStaticResult and exits unless it holds column hierarchies and a non-empty data array. It
' then updates the menu check marks and usually refits fixed column widths. Results-mode handlers
' assign the ResultsMode property and then call SetMenuesState, so the check marks follow
' QueryStaticResult.ResultsMode, while grouping choices are also written into IQueryTableStyle.
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportTableSource
    Inherits CubePlayerStaticReportBaseSource
    '--  ----------------------------------------------------------------------------

#Region " TABLE "

    ''' <summary>
    ''' Click handler for a grouping menu item whose Tag is a string of the form caption||||column.
    ''' For example, "Region||||3" splits into "Region" and "3". Any other sender, a missing or
    ''' non-string Tag, or a split that does not give exactly two parts leaves the grouping
    ''' untouched.
    ''' </summary>
    Private Sub OnMenuSetGroupingCol(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is Nothing Then Exit Sub
        ' The exact type comparison means a subclass of ToolStripMenuItem is rejected as well.
        If Not (sender.GetType Is GetType(ToolStripMenuItem)) Then Exit Sub
        Dim MyMenuItem As ToolStripMenuItem = sender
        If MyMenuItem Is Nothing Then Exit Sub
        If MyMenuItem.Tag Is Nothing Then Exit Sub
        If Not (MyMenuItem.Tag.GetType Is GetType(String)) Then Exit Sub
        Dim TagStr As String = CType(MyMenuItem.Tag, String)
        Dim MyInfoArray As String() = Split(TagStr, "||||")
        ' A caption that itself contains the separator yields more than two parts and is ignored
        ' here.
        If Not (MyInfoArray.Length = 2) Then Exit Sub
        ' The second part goes into the grouping column and the first into its caption. If any
        ' assignment throws, grouping is turned off with column -1 and an empty caption, so the
        ' three values are never left partly set.
        Try
            QueryStaticResult.DoIHaveSubtotalsGrouping = True
            QueryStaticResult.SubtotalsGroupingColumn = MyInfoArray(1)
            QueryStaticResult.SubtotalsGroupingColumnString = MyInfoArray(0)
        Catch ex As Exception
            QueryStaticResult.DoIHaveSubtotalsGrouping = False
            QueryStaticResult.SubtotalsGroupingColumn = -1
            QueryStaticResult.SubtotalsGroupingColumnString = ""
        End Try
        ' The three values are mirrored into the table style under fixed keys whether grouping was
        ' set or reset, so the style always carries the same state as QueryStaticResult, including
        ' the reset values after a failure.
        IQueryTableStyle.SetValue("bDoIHaveSubtotalsGrouping", QueryStaticResult.DoIHaveSubtotalsGrouping)
        IQueryTableStyle.SetValue("iSubtotalsGroupingColumn", QueryStaticResult.SubtotalsGroupingColumn)
        IQueryTableStyle.SetValue("sSubtotalsGroupingColumnString", QueryStaticResult.SubtotalsGroupingColumnString)
        ' The comparison with 0 applies to the bracketed Boolean and Not then inverts it, so the
        ' block runs exactly when grouping is on and the column index is above zero. Column 0 or
        ' the -1 reset skips regrouping.
        If Not (QueryStaticResult.DoIHaveSubtotalsGrouping = True AndAlso _
                QueryStaticResult.SubtotalsGroupingColumn > 0) = 0 Then
            ' Existing subtotal rows are cleared and column 0 is removed inside one
            ' BeginUpdate/EndUpdate pair, so the grid repaints once before the results are
            ' rebuilt.
            GridQueryControl.BeginUpdate()
            GridQueryControl.Subtotal(AggregateEnum.Clear)
            GridQueryControl.Cols.Remove(0)
            GridQueryControl.EndUpdate()
            ' The subtotals mode is passed by its enum name as a string; the results are then
            ' redrawn and the column widths refitted.
            QueryStaticResult.SetTableViewQTR(GridResultsModeEnum.GridSubtotalsNormal.ToString)
            mvarQueryStaticResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If

    End Sub


    ''' <summary>
    ''' Overridable hook for a mouse-up at MyRow/MyColumn. It classifies the cell and, for header
    ''' cells holding a QueryStaticReportMember, appends Filter and Isolate entries for that member
    ''' to PopupMenu. The grid is passed ByRef but is only read here.
    ''' </summary>
    Protected Overridable Sub OnSimplePartialMouseUp(ByRef MyGridControl As C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByVal e As MouseEventArgs)

        ' At most one of the three flags ends up True: MyFixed for column-header rows, MyHeads for
        ' row-header columns and MyRead for in-range data cells.
        Dim MyHeads As Boolean = False
        Dim MyFixed As Boolean = False
        Dim MyRead As Boolean = False
        Dim RowHeader As QueryStaticReportMember = Nothing


        With MyGridControl
            ' Any exception while reading the grid or building menus is swallowed, so a failure
            ' can leave the menus partly built with no error shown.
            Try
                ' The row test comes first, so top-left corner cells count as fixed header rows,
                ' not as row headers.
                If MyRow < .Rows.Fixed Then
                    MyHeads = False
                    MyFixed = True
                    MyRead = False
                ElseIf MyColumn < QueryStaticResult.FixedColumnCount Then
                    MyHeads = True
                    MyFixed = False
                    MyRead = False
                Else
                    ' With 2 fixed rows, FixedColumnCount 1 and a 10 by 5 grid, cell (2,1) reads
                    ' True. Cell (10,1) fails the Rows.Count bound and leaves all flags False, so
                    ' nothing is added.
                    MyRead = (MyRow >= .Rows.Fixed)
                    MyRead = MyRead And (MyRow < .Rows.Count)
                    MyRead = MyRead And (MyColumn >= QueryStaticResult.FixedColumnCount)
                    MyRead = MyRead And (MyColumn < .Cols.Count)
                End If

                ' In this branch both flags are already False; clearing them again keeps MyRead
                ' exclusive of the header flags.
                If MyRead Then
                    MyHeads = False
                    MyFixed = False
                End If

                ' As with the grouping check, Not applies after the comparison with 0, so this
                ' holds when any flag is set. Data cells pass it, but only header cells go on to
                ' build menus.
                If Not (MyHeads OrElse MyFixed OrElse MyRead) = 0 Then
                    If MyHeads Or MyFixed Then
                        ' A header cell without user data has no member to filter or isolate.
                        If .GetUserData(MyRow, MyColumn) Is Nothing Then
                            Exit Sub
                        End If

                        ' Only user data whose exact type is QueryStaticReportMember is used;
                        ' anything else exits without touching the menus.
                        Select Case (.GetUserData(MyRow, MyColumn).GetType Is GetType(QueryStaticReportMember))

                            Case True : RowHeader = .GetUserData(MyRow, MyColumn)
                                If RowHeader Is Nothing Then Exit Sub

                                ' Measures-level members and other members get the same three
                                ' entries and differ only in the icon index taken from
                                ' ImageList16Olap.
                                If RowHeader.LevelUniqueName = "[Measures].[MeasuresLevel]" Then
                                    ' Each entry carries the member in its Tag, so OnFilterMember,
                                    ' OnFilterMemberMoreOptions and OnIsolateMember can read it
                                    ' back from the sender.
                                    Dim newitem1 As ToolStripMenuItem = New ToolStripMenuItem(RowHeader.MemberCaption, ImageList16Olap.Images(30), New EventHandler(AddressOf OnFilterMember))
                                    newitem1.Tag = RowHeader
                                    menuFilter.DropDownItems.Add(newitem1)
                                    newitem1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New EventHandler(AddressOf OnFilterMemberMoreOptions))
                                    newitem1.Tag = RowHeader
                                    menuFilter.DropDownItems.Add(newitem1)

                                    Dim newitem4 As ToolStripMenuItem = New ToolStripMenuItem(RowHeader.MemberCaption, ImageList16Olap.Images(30), New EventHandler(AddressOf OnIsolateMember))
                                    newitem4.Tag = RowHeader
                                    menuIsolate.DropDownItems.Add(newitem4)

                                    ' This method does not clear menuFilter, menuIsolate or
                                    ' PopupMenu before appending, so repeated calls add to
                                    ' whatever they already contain.
                                    PopupMenu.Items.Add(New ToolStripSeparator)
                                    PopupMenu.Items.Add(menuFilter)
                                    PopupMenu.Items.Add(menuIsolate)
                                Else
                                    Dim newitem1 As ToolStripMenuItem = New ToolStripMenuItem(RowHeader.MemberCaption, ImageList16Olap.Images(33), New EventHandler(AddressOf OnFilterMember))
                                    newitem1.Tag = RowHeader
                                    menuFilter.DropDownItems.Add(newitem1)
                                    newitem1 = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS, Nothing, New EventHandler(AddressOf OnFilterMemberMoreOptions))
                                    newitem1.Tag = RowHeader
                                    menuFilter.DropDownItems.Add(newitem1)

                                    Dim newitem4 As ToolStripMenuItem = New ToolStripMenuItem(RowHeader.MemberCaption, ImageList16Olap.Images(33), New EventHandler(AddressOf OnIsolateMember))
                                    newitem4.Tag = RowHeader
                                    menuIsolate.DropDownItems.Add(newitem4)

                                    PopupMenu.Items.Add(New ToolStripSeparator)
                                    PopupMenu.Items.Add(menuFilter)
                                    PopupMenu.Items.Add(menuIsolate)
                                End If

                            ' User data of any other type ends the handler with no menu change.
                            Case Else : Exit Sub

                        End Select

                    End If

                End If
            Catch ex As Exception
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Overridable hook with an empty body; as shown, it ignores the mouse-up.
    ''' </summary>
    Protected Overridable Sub OnFullMouseUp(ByRef MyGridControl As C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByVal e As MouseEventArgs)

    End Sub

    ''' <summary>
    ''' Switches the grid to simple display. The five guards, repeated in each menu handler below,
    ''' make the click do nothing when there is no result, no column hierarchies or an empty data
    ''' array. Clicking the mode that is already active also does nothing, so the grid is not
    ''' rebuilt needlessly.
    ''' </summary>
    Overridable Sub OnTableDisplaySimple(ByVal MySender As System.Object, ByVal MyEvent As System.EventArgs) Handles menuTableDisplaySimple.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        If Not DisplayMode = DisplayModeEnum.DISPLAY_SIMPLE Then
            ' The three display items act as radio buttons: exactly one is checked, and this is
            ' set before the redraw.
            menuTableDisplaySimple.Checked = True
            menuTableDisplayPartial.Checked = False
            menuTableDisplayFull.Checked = False
            DisplayCellsetSimple()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same flow as the simple handler, drawing through DisplayCellsetPartial and then
    ''' refitting widths.
    ''' </summary>
    Overridable Sub OnTableDisplayPartial(ByVal MySender As System.Object, ByVal MyEvent As System.EventArgs) Handles menuTableDisplayPartial.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        If Not DisplayMode = DisplayModeEnum.DISPLAY_PARTIAL Then
            menuTableDisplaySimple.Checked = False
            menuTableDisplayPartial.Checked = True
            menuTableDisplayFull.Checked = False
            DisplayCellsetPartial()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    ''' <summary>
    ''' Full display redraws through DisplayCellsetFull but, unlike the simple and partial handlers,
    ''' does not call SetTableExtendedTableProperties_SetFixColumnWidth afterwards.
    ''' </summary>
    Overridable Sub OnTableDisplayFull(ByVal MySender As System.Object, ByVal MyEvent As System.EventArgs) Handles menuTableDisplayFull.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        ' The full menu item corresponds to DISPLAY_NORMAL, not to a separately named full mode.
        If Not DisplayMode = DisplayModeEnum.DISPLAY_NORMAL Then
            menuTableDisplaySimple.Checked = False
            menuTableDisplayPartial.Checked = False
            menuTableDisplayFull.Checked = True
            DisplayCellsetFull()
        End If
    End Sub


    ''' <summary>
    ''' Sets each results-mode item's check from QueryStaticResult.ResultsMode, so at most one of
    ''' the twelve items is checked. None, or any mode without an item here, leaves all of them
    ''' unchecked.
    ''' </summary>
    Private Sub SetMenuesState()

        menuTableResultsDisplayQueryResults.Checked = (QueryStaticResult.ResultsMode = GridResultsModeEnum.GridQueryResults)
        menuTableResultsDisplaySumsRight.Checked = (QueryStaticResult.ResultsMode = GridResultsModeEnum.GridSumsRight)
        menuTableResultsDisplaySumsBottom.Checked = (QueryStaticResult.ResultsMode = GridResultsModeEnum.GridSumsBottom)
        menuTableResultsDisplaySumsBoth.Checked = (QueryStaticResult.ResultsMode = GridResultsModeEnum.GridSumsBoth)
        menuTableResultsDisplayPercentSet.Checked = (QueryStaticResult.ResultsMode = GridResultsModeEnum.GridPercentSet)
        menuTableResultsDisplayPercentSeries.Checked = (QueryStaticResult.ResultsMode = GridResultsModeEnum.GridPercentSeries)
        menuTableResultsDisplayMaxMin.Checked = (QueryStaticResult.ResultsMode = GridResultsModeEnum.GridMaxMin)
        menuTableResultsDisplayDifference.Checked = (QueryStaticResult.ResultsMode = GridResultsModeEnum.GridDifference)
        menuTableResultsDisplayAverage.Checked = (QueryStaticResult.ResultsMode = GridResultsModeEnum.GridAverage)
        menuTableResultsDisplayRank.Checked = (QueryStaticResult.ResultsMode = GridResultsModeEnum.GridRank)
        menuTableResultsDisplayDissapation.Checked = (QueryStaticResult.ResultsMode = GridResultsModeEnum.GridDissipationInSet)
        ' The subtotals item is tied to GridSubtotalsNormal, the same mode the grouping handler
        ' renders in.
        menuTableResultsSubTotals.Checked = (QueryStaticResult.ResultsMode = GridResultsModeEnum.GridSubtotalsNormal)

    End Sub

    ''' <summary>
    ''' Unlike the other results handlers, this one also acts when GridQueryResults is already the
    ''' active mode.
    ''' </summary>
    Public Overridable Sub OnTableShowAsNormal(ByVal sender As Object, ByVal e As EventArgs) Handles menuTableResultsDisplayQueryResults.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        ' The guard reads QueryStaticResult.ResultsMode but the assignment goes to this class's
        ' ResultsMode property. SetMenuesState reads the former, so the checks show the new mode
        ' once the value set here is visible through QueryStaticResult.
        If QueryStaticResult.ResultsMode <> GridResultsModeEnum.GridQueryResults Then
            ResultsMode = GridResultsModeEnum.GridQueryResults
            SetMenuesState()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        Else
            ' Setting None first makes the property pass through a different value before
            ' returning to GridQueryResults, so a repeat click still assigns a changed value
            ' instead of the same one.
            ResultsMode = GridResultsModeEnum.None
            ResultsMode = GridResultsModeEnum.GridQueryResults
            SetMenuesState()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    ''' <summary>
    ''' No Handles clause binds this to a menu. Its body matches OnTableShowAsSubTotals, and both
    ''' set GridSubtotalsNormal.
    ''' </summary>
    Public Overridable Sub OnTableShowAsNormalSubTotal(ByVal sender As Object, ByVal e As EventArgs)
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub

        If QueryStaticResult.ResultsMode <> GridResultsModeEnum.GridSubtotalsNormal Then
            ResultsMode = GridResultsModeEnum.GridSubtotalsNormal
            SetMenuesState()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If

    End Sub

    ' Obrabortka nasteecha
    Public Overridable Sub OnTableShowAsSumsRight(ByVal sender As Object, ByVal e As EventArgs) Handles menuTableResultsDisplaySumsRight.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        ' Repeat clicks on the active mode are ignored; only a change reassigns ResultsMode,
        ' updates the checks and refits the widths.
        If QueryStaticResult.ResultsMode <> GridResultsModeEnum.GridSumsRight Then
            ResultsMode = GridResultsModeEnum.GridSumsRight
            SetMenuesState()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    ' Na Vniz
    Public Overridable Sub OnTableShowAsSumsBottom(ByVal sender As Object, ByVal e As EventArgs) Handles menuTableResultsDisplaySumsBottom.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        ' Same pattern as the sums-right handler, switching to GridSumsBottom.
        If QueryStaticResult.ResultsMode <> GridResultsModeEnum.GridSumsBottom Then
            ResultsMode = GridResultsModeEnum.GridSumsBottom
            SetMenuesState()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    ' Na obe storoni
    Public Overridable Sub OnTableShowAsSumsBoth(ByVal sender As Object, ByVal e As EventArgs) Handles menuTableResultsDisplaySumsBoth.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        ' Same pattern, switching to GridSumsBoth; SetMenuesState then checks only the both-sums
        ' item.
        If QueryStaticResult.ResultsMode <> GridResultsModeEnum.GridSumsBoth Then
            ResultsMode = GridResultsModeEnum.GridSumsBoth
            SetMenuesState()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    ' Procentnaya dolya v nabore
    Public Overridable Sub OnTableShowAsPercentSet(ByVal sender As Object, ByVal e As EventArgs) Handles menuTableResultsDisplayPercentSet.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        ' Same pattern, switching to GridPercentSet.
        If QueryStaticResult.ResultsMode <> GridResultsModeEnum.GridPercentSet Then
            ResultsMode = GridResultsModeEnum.GridPercentSet
            SetMenuesState()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    ' Proc serii
    Public Overridable Sub OnTableShowAsPercentSeries(ByVal sender As Object, ByVal e As EventArgs) Handles menuTableResultsDisplayPercentSeries.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        ' Same pattern, switching to GridPercentSeries, which has its own menu item separate from
        ' the percent-set one.
        If QueryStaticResult.ResultsMode <> GridResultsModeEnum.GridPercentSeries Then
            ResultsMode = GridResultsModeEnum.GridPercentSeries
            SetMenuesState()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    ' MAX/MIN
    Public Overridable Sub OnTableShowAsMaxMin(ByVal sender As Object, ByVal e As EventArgs) Handles menuTableResultsDisplayMaxMin.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        ' Same pattern, switching to GridMaxMin.
        If QueryStaticResult.ResultsMode <> GridResultsModeEnum.GridMaxMin Then
            ResultsMode = GridResultsModeEnum.GridMaxMin
            SetMenuesState()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    '  Raznost
    Public Overridable Sub OnTableShowAsDifference(ByVal sender As Object, ByVal e As EventArgs) Handles menuTableResultsDisplayDifference.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        ' Same pattern, switching to GridDifference.
        If QueryStaticResult.ResultsMode <> GridResultsModeEnum.GridDifference Then
            ResultsMode = GridResultsModeEnum.GridDifference
            SetMenuesState()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    '  Raspredelenie v nabore
    Public Overridable Sub OnTableShowAsDissipationInSet(ByVal sender As Object, ByVal e As EventArgs) Handles menuTableResultsDisplayDissapation.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        ' The enum value is GridDissipationInSet while its menu item is
        ' menuTableResultsDisplayDissapation; SetMenuesState pairs these two.
        If QueryStaticResult.ResultsMode <> GridResultsModeEnum.GridDissipationInSet Then
            ResultsMode = GridResultsModeEnum.GridDissipationInSet
            SetMenuesState()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    '  Srednee
    Public Overridable Sub OnTableShowAsAverage(ByVal sender As Object, ByVal e As EventArgs) Handles menuTableResultsDisplayAverage.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        ' Same pattern, switching to GridAverage.
        If QueryStaticResult.ResultsMode <> GridResultsModeEnum.GridAverage Then
            ResultsMode = GridResultsModeEnum.GridAverage
            SetMenuesState()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    Public Overridable Sub OnTableShowAsRank(ByVal sender As Object, ByVal e As EventArgs) Handles menuTableResultsDisplayRank.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        ' Same pattern, switching to GridRank.
        If QueryStaticResult.ResultsMode <> GridResultsModeEnum.GridRank Then
            ResultsMode = GridResultsModeEnum.GridRank
            SetMenuesState()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    '  Tolko promejutochnie itogi
    Public Overridable Sub OnTableShowAsSubTotals(ByVal sender As Object, ByVal e As EventArgs) Handles menuTableResultsSubTotals.Click
        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        ' Shares GridSubtotalsNormal with OnTableShowAsNormalSubTotal; once either has set that
        ' mode, clicking the other does nothing until the mode changes.
        If QueryStaticResult.ResultsMode <> GridResultsModeEnum.GridSubtotalsNormal Then
            ResultsMode = GridResultsModeEnum.GridSubtotalsNormal
            SetMenuesState()
            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End If
    End Sub

    ''' <summary>
    ''' Reports a connection change through OnPropertyChanged with no payload. It skips the result
    ''' guards, so it works even before any query has returned data.
    ''' </summary>
    Public Overridable Sub OnMenuTableConnect(ByVal sender As Object, ByVal e As EventArgs) Handles menuTableConnect.Click
        OnPropertyChanged(PropertyEnum.ConnectionChanged, Nothing)

    End Sub

    ''' <summary>
    ''' Overrides the base refresh with the same five guards and then only refits fixed column
    ''' widths; no query or redraw is started here.
    ''' </summary>
    Public Overrides Sub OnMenuRefresh(ByVal sender As Object, ByVal e As EventArgs)

        If QueryStaticResult Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies Is Nothing Then Exit Sub
        If QueryStaticResult.ColumnHeirarchies.Count <= 0 Then Exit Sub
        If QueryStaticResult.DataArray Is Nothing Then Exit Sub
        If QueryStaticResult.DataArray.Length <= 0 Then Exit Sub
        SetTableExtendedTableProperties_SetFixColumnWidth(True)

    End Sub
#End Region

End Class
End Namespace
