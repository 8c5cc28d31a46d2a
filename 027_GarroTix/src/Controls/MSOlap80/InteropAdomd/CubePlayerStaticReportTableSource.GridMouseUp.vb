' Builds the right-click context menu of the static report results grid on mouse-up, choosing its
' items from the grid region under the cursor. The clicked row and column are stored in
' mvarMouseRow and mvarMouseCol. The region is found by comparing them with QueryStaticResult's
' fixed, data and sum row and column counts. Body cells get a Format cascade and then jump to the
' grouping section, while header, corner and sum areas get sort, user-group, row-number,
' column-number and format items. In drill-through mode a Grouping submenu for subtotals is
' appended, and item Tags carry the cell context to the click handlers, while a left click only
' tests mvarPerFormsort.
#Region "Imports"

Imports System.Runtime.InteropServices

#Region "Grid templatte"
Imports C1.Win.C1FlexGrid.Util
Imports C1.Win.C1FlexGrid
#End Region

Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D

' Cube Player
Imports GarroTix.ErrorHandler
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

' TOOLTIPS 
Imports GarroTix.Common.Tooltips

Imports GarroTix.Common.AlphaImageList

' ADOMD Parser
Imports GarroTix.Parser.MSOlap80

#End Region

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerStaticReportTableSource
        Inherits CubePlayerStaticReportBaseSource

#Region "MENUS & CONTEXT MENUS"

        '========================================================================================
        '==================                               =======================================
        '==================     MENU & CONTEXT MENU       =======================================
        '==================                               =======================================
        '========================================================================================


#End Region

#Region "OnGridQueryResultsMouseUp"
        ' ============================================
        Protected Overridable Sub OnGridQueryResultsMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridQueryResults_MULTI.MouseUp
            ' The grid that raised the event; its MouseRow and MouseCol give the hit cell, and
            ' some user-data lookups below read it while others read GridQueryControl through gr.
            Dim collection As C1.Win.C1FlexGrid.C1FlexGrid

            ' Both fields are reset before any early exit, so a click outside the cells leaves -1
            ' for the handlers that read them later; real indexes are copied in only after both
            ' coordinates prove non-negative.
            mvarMouseRow = -1
            mvarMouseCol = -1

            ' Stays empty unless a hierarchy header is clicked, and it is compared with
            ' UserGroupsHierarchy to decide whether the define-groups item is offered.
            Dim strHierarchyUniqueName As String
            ' Starts as "Bla", which matches none of "Sum", "Count" or "Avg", so no subtotal item
            ' gets the marked image unless a stored column type is found for the clicked column.
            Dim strColType As String

            ' Measure of the clicked data cell, found by name and handed to the measure format
            ' item through its Tag.
            Dim qm As QueryMeasure

            ' Report member behind a clicked header cell; it stays Nothing for other cells and is
            ' passed to the caption, text angle and colour builders.
            Dim menuMeasure As QueryStaticReportMember
            ' Filled only when the click is on a column header, from that cell's user data.
            Dim StaticReportCellMember As QueryStaticReportMember

            Dim item_MINIGRAPH As System.Windows.Forms.ToolStripMenuItem
            Dim item_MINIGRAPH_Vertical As System.Windows.Forms.ToolStripMenuItem
            Dim item_MINIGRAPH_Horizontal As System.Windows.Forms.ToolStripMenuItem
            Dim item_MINIGRAPH_Vertical_Parent As System.Windows.Forms.ToolStripMenuItem

            Dim item_NotSortMeasures As System.Windows.Forms.ToolStripMenuItem
            Dim item_ShowBars As System.Windows.Forms.ToolStripMenuItem
            Dim item_NULLZeros As System.Windows.Forms.ToolStripMenuItem
            Dim item_Sort As System.Windows.Forms.ToolStripMenuItem
            Dim item_Notes As System.Windows.Forms.ToolStripMenuItem
            Dim menuItemColor_Header As System.Windows.Forms.ToolStripMenuItem
            Dim item_Text_Angle As System.Windows.Forms.ToolStripMenuItem
            Dim item_Column As System.Windows.Forms.ToolStripMenuItem

            Dim item_CELL As System.Windows.Forms.ToolStripMenuItem
            Dim item_HIERARCHY As System.Windows.Forms.ToolStripMenuItem


            ' Default label for the mini-graph measure ordering toggle; it is swapped for the
            ' group-measures text when DoNotSortMeasuresMiniGraph is already set, so the label
            ' always offers the opposite of the current state.
            Dim strMesage As String = My.Resources.CubePlayerLocalization.Z0046_MG_DO_NOT_GROUP_MEASURES

            ' CType raises InvalidCastException for a sender that is not a C1FlexGrid, so the
            ' Nothing test below only catches a null sender.
            collection = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
            If collection Is Nothing Then
                Exit Sub
            End If

            Dim mvarMouseRowInBody As Integer
            Dim mvarMouseColInBody As Integer

            ' The grid reports a negative index when the pointer is not over a row or column, and
            ' the checks below use that to leave.
            mvarMouseRowInBody = collection.MouseRow : mvarMouseColInBody = collection.MouseCol
            strColType = "Bla" : strHierarchyUniqueName = ""

            ' These exits apply to every mouse button, so neither the menu nor the left-click test
            ' runs for a click off the cells.
            If mvarMouseRowInBody < 0 Then Exit Sub
            If mvarMouseColInBody < 0 Then Exit Sub

            ' The stored coordinates become valid only here, after both indexes passed the checks.
            mvarMouseRow = mvarMouseRowInBody : mvarMouseCol = mvarMouseColInBody

            ' Only the right and left buttons are handled; any other button ends the handler with
            ' the stored coordinates set.
            Select Case e.Button

                Case MouseButtons.Right

                    ' Check popup menu
                    If PopupMenu Is Nothing Then Exit Sub
                    ' The handler works only on a menu that already holds items; it is cleared and
                    ' rebuilt below, so nothing from the previous click stays.
                    If PopupMenu.Items.Count <= 0 Then Exit Sub
                    ' All region tests below read their counts from QueryStaticResult, so without
                    ' a result no menu is built.
                    If QueryStaticResult Is Nothing Then Exit Sub

                    ' Remove all menu command items
                    PopupMenu.Items.Clear()

                    ' CLEAR FILTERs
                    menuFilter.DropDownItems.Clear()

                    ' CLEAR ISOLATE
                    menuIsolate.DropDownItems.Clear()

                    ' Points at GridQueryControl and supplies the user data used to classify the
                    ' clicked cell in the region tests.
                    Dim gr As C1.Win.C1FlexGrid.C1FlexGrid

                    ' DISPLAY
                    PopupMenu.Items.Add(menuTableDisplay)
                    ' With PopupMenu and the filter and isolate submenus emptied, these shared
                    ' items open every right-click menu before any region-specific entries are
                    ' added.
                    PopupMenu.Items.Add(menuTableResultsDisplay)
                    PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())

                    PopupMenu.Items.Add(menuTableConnect)

                    gr = GridQueryControl

                    ' In drill-through mode the region analysis is skipped and control goes
                    ' straight to the header checks and then to the grouping section.
                    If mvarResultsMode = GridResultsModeEnum.DRILL_THROUGH Then

                    Else

                        ' When MeasureAxisPosition is set, nothing is added here and control
                        ' continues with the shared header checks below.
                        If QueryStaticResult IsNot Nothing AndAlso QueryStaticResult.MeasureAxisPosition Then
                            ' pass

                        Else
                            ' A body cell lies at or past both the fixed columns and the fixed
                            ' rows; this branch builds its own Format cascade and ends with a jump
                            ' that skips the header menus.
                            If mvarMouseCol >= QueryStaticResult.FixedColumnCount AndAlso _
                                    mvarMouseRow >= QueryStaticResult.FixedRowCount Then

                                ' Finds the measure of the clicked cell. qm is set only on a
                                ' match, and qm becomes the Tag of the measure format entry. When
                                ' no measure matches or the cell holds something else, qm is not
                                ' assigned here.
                                If gr.GetUserData(mvarMouseRow, mvarMouseCol).GetType Is GetType(QueryStaticReportCell) Then
                                    With CType(gr.GetUserData(mvarMouseRow, mvarMouseCol), QueryStaticReportCell)
                                        ' Linear scan of the result's measures comparing
                                        ' MeasureName with the cell's CellMeasure; the first match
                                        ' wins.
                                        For Each measureItem As QueryMeasure In QueryStaticResult.QueryMeasures
                                            If measureItem.MeasureName = .CellMeasure Then
                                                qm = measureItem
                                                Exit For
                                            End If
                                        Next
                                    End With
                                End If

                                ' The cell-level format items are offered only outside
                                ' drill-through results.
                                If Not QueryStaticResult.ResultsMode = GridResultsModeEnum.DRILL_THROUGH Then

                                    PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())

                                    ' CONTEXT MENU - FORMAT
                                    Dim menuItem_MeasureFormat As System.Windows.Forms.ToolStripMenuItem
                                    Dim ContextMenu As System.Windows.Forms.ToolStripMenuItem
                                    ' Local Format submenu that collects every cell-level item
                                    ' added in this branch.
                                    ContextMenu = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0041_FORMAT, Nothing)
                                    menuItem_MeasureFormat = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0041_MEASURE_FORMAT, Nothing, New System.EventHandler(AddressOf OnFormat))
                                    ' The measure found above rides on the Tag so the format
                                    ' handler can tell which measure was clicked.
                                    menuItem_MeasureFormat.Tag = qm
                                    If mvarMouseCol >= QueryStaticResult.FixedColumnCount AndAlso _
                                        mvarMouseRow >= QueryStaticResult.FixedRowCount Then
                                        ContextMenu.DropDownItems.Add(menuItem_MeasureFormat)
                                    End If

                                    ' The submenu is attached to PopupMenu before it is filled;
                                    ' the items added to it later still appear because the same
                                    ' submenu object is shown.
                                    PopupMenu.Items.Add(ContextMenu)

                                    ' MENU - NULL to Zeros
                                    If QueryStaticResult.IsItReplaceNULLwithZeros Then
                                        ' The label shows the conversion that a click would
                                        ' perform, reversed from the current
                                        ' IsItReplaceNULLwithZeros state; both labels route to the
                                        ' same handler, and the Tag is cleared.
                                        item_NULLZeros = New System.Windows.Forms.ToolStripMenuItem("0.00 --> NULL", Nothing, New System.EventHandler(AddressOf OnNULLtoZeros))
                                    Else
                                        item_NULLZeros = New System.Windows.Forms.ToolStripMenuItem("NULL --> 0.00", Nothing, New System.EventHandler(AddressOf OnNULLtoZeros))
                                    End If
                                    item_NULLZeros.Tag = Nothing
                                    PopupMenu.Items.Add(item_NULLZeros)

                                    ' SHOW BARS
                                    If MiniGraph.Active = False Then

                                        ' The label reflects bDoWeHaveBars, offering removal when
                                        ' bars are shown and display when they are not, with one
                                        ' handler for both.
                                        If QueryStaticResult.bDoWeHaveBars Then
                                            item_ShowBars = _
                                        New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0042_REMOVE_BARS, Nothing, New System.EventHandler(AddressOf OnDrawBars))
                                        Else
                                            item_ShowBars = _
                                       New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0042_SHOW_BARS, Nothing, New System.EventHandler(AddressOf OnDrawBars))
                                        End If

                                        ContextMenu.DropDownItems.Add(item_ShowBars)

                                    End If

                                    ContextMenu.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())

                                    ' MINIGRAPH - MEASURE does not sort measures                                        
                                    item_Column = menuColumnMenuItem(Nothing, True, True, True)
                                    ContextMenu.DropDownItems.Add(item_Column)

                                    ' The block always runs; it adds the mini-graph submenu with
                                    ' its measure ordering toggle.
                                    If True Then

                                        ' The label switches to the group-measures text when
                                        ' measures are currently kept unsorted for the mini-graph.
                                        If QueryStaticResult.DoNotSortMeasuresMiniGraph Then
                                            strMesage = My.Resources.CubePlayerLocalization.Z0046_MG_GROUP_MEASURES
                                        End If

                                        ContextMenu.DropDownItems.Add(New ToolStripSeparator)

                                        Dim _item_NotSortMeasures As ToolStripMenuItem
                                        _item_NotSortMeasures = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0046_MG, Nothing)
                                        ContextMenu.DropDownItems.Add(_item_NotSortMeasures)

                                        item_NotSortMeasures = _
                                            New System.Windows.Forms.ToolStripMenuItem(strMesage, Nothing, New System.EventHandler(AddressOf OnDoNotSortMeasures))

                                        _item_NotSortMeasures.DropDownItems.Add(item_NotSortMeasures)
                                        ' With an active mini-graph a single-graph configuration
                                        ' item is added, and the two clear items appear only when
                                        ' RenderAdditionalCfg already holds entries.
                                        If MiniGraph.Active Then
                                            _item_NotSortMeasures.DropDownItems.Add(New ToolStripSeparator)
                                            Dim ms As ToolStripMenuItem
                                            ms = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0051_MENU_SINGLE_MG_CONFIG, _
                                                                                            Nothing, _
                                                                                            New System.EventHandler(AddressOf OnSingleMGconfig))
                                            _item_NotSortMeasures.DropDownItems.Add(ms)
                                            If RenderAdditionalCfg.Count > 0 Then
                                                _item_NotSortMeasures.DropDownItems.Add(New ToolStripSeparator)
                                                Dim ms_ As ToolStripMenuItem
                                                ms_ = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0051_MENU_SINGLE_MG_CONFIG_CLEAR_SELECTED, _
                                                                                                 Nothing, _
                                                                                                 New System.EventHandler(AddressOf OnSingleMGconfigClearSelected))
                                                _item_NotSortMeasures.DropDownItems.Add(ms_)
                                                ms_ = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0051_MENU_SINGLE_MG_CONFIG_CLEAR_ALL, _
                                                                                                 Nothing, _
                                                                                                 New System.EventHandler(AddressOf OnSingleMGconfigClearAll))
                                                _item_NotSortMeasures.DropDownItems.Add(ms_)
                                            End If
                                        End If
                                    End If


                                    ' Notes get their own submenu whose single entry opens note
                                    ' editing through OnNotes.
                                    ContextMenu.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())

                                    ' MEMBER NOTES
                                    Dim mNotes As ToolStripMenuItem
                                    mNotes = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0048_NOTES, _
                                                      Nothing)
                                    ContextMenu.DropDownItems.Add(mNotes)

                                    ' + accesName notes
                                    item_Notes = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0048_NOTES_EDIT, _
                                         Nothing, New System.EventHandler(AddressOf OnNotes))
                                    mNotes.DropDownItems.Add(item_Notes)

                                End If

                                ' Jumps past the header-region menus, so a body cell menu holds
                                ' the shared head items, this Format cascade and, in
                                ' drill-through, the grouping submenu.
                                GoTo SubtotalsMenu
                            End If

                            ' Control reaches here only when the click is left of the data columns
                            ' or inside the header rows; rows in the body (row headers) add
                            ' nothing at this point.
                            If mvarMouseRow >= QueryStaticResult.FixedRowCount Then
                                ' pass
                            ElseIf mvarMouseRow < QueryStaticResult.FixedRowCount AndAlso _
                                mvarMouseCol >= QueryStaticResult.FixedColumnCount + QueryStaticResult.ColumnCount AndAlso _
                                mvarMouseCol < QueryStaticResult.FixedColumnCount + QueryStaticResult.ColumnCount + QueryStaticResult.SumColumnCount Then

                                ' SORT
                                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                                PopupMenu.Items.Add(menuSort)

                            ElseIf gr.GetUserData(mvarMouseRow, mvarMouseCol) Is Nothing Then
                            ElseIf gr.GetUserData(mvarMouseRow, mvarMouseCol).GetType Is GetType(QueryStaticReportCell) Then

                            Else

                                Dim hier As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy

                                ' For a hierarchy header the hierarchy is stored in menuHierarchy
                                ' for later handlers, and its unique name is kept for the
                                ' user-groups comparison further down.
                                If True = (gr.GetUserData(mvarMouseRow, mvarMouseCol).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy)) Then

                                    hier = CType(gr.GetUserData(mvarMouseRow, mvarMouseCol), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy)
                                    menuHierarchy = hier

                                    If Not (hier Is Nothing) Then strHierarchyUniqueName = hier.HierarchyUniqueName

                                    If Not QueryStaticResult.RowHeirarchies Is Nothing AndAlso QueryStaticResult.RowHeirarchies.Count > 0 Then

                                        ' The hierarchy is looked up in RowHeirarchies by its
                                        ' unique name, but nothing is done with the result in this
                                        ' step.
                                        If Not QueryStaticResult.RowHeirarchies(hier.HierarchyUniqueName) Is Nothing Then

                                        End If
                                    End If

                                ElseIf True = (gr.GetUserData(mvarMouseRow, mvarMouseCol).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)) Then

                                ElseIf True = ((gr.GetUserData(mvarMouseRowInBody, mvarMouseColInBody).GetType Is GetType(String)) AndAlso CStr(gr.GetUserData(mvarMouseRowInBody, mvarMouseColInBody)) = "RWNH") Then
                                    ' The cell marked with the string RWNH gets a menu reduced to
                                    ' a single remove item; errors while building it are swallowed
                                    ' and the menu keeps whatever was added.
                                    Try

                                        If QueryStaticResult.ResultsMode <> GridResultsModeEnum.DRILL_THROUGH Then

                                            ' Clearing discards the shared head items, so the
                                            ' remove entry stands at the top.
                                            If PopupMenu.Items.Count > 0 Then PopupMenu.Items.Clear()
                                            item_HIERARCHY = _
                                                New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0040_REMOVE_ROW_NUMBERS, ImageList16.Images(28), New System.EventHandler(AddressOf OnMenu_RowNumbersRemove))
                                            ' Name and Tag match the remove item built in the
                                            ' row-number toggle further down, so the handler
                                            ' receives the same values from either place.
                                            item_HIERARCHY.Name = "REMOVE_RWNH"
                                            item_HIERARCHY.Tag = "REMOVE_RWNH"
                                            PopupMenu.Items.Add(item_HIERARCHY)

                                        End If

                                    Catch ex As Exception
                                        'pass
                                    End Try

                                ElseIf True = ((gr.GetUserData(mvarMouseRowInBody, mvarMouseColInBody).GetType Is GetType(String)) AndAlso CStr(gr.GetUserData(mvarMouseRowInBody, mvarMouseColInBody)) = "UGRH") Then

                                    ' The cell marked with the string UGRH is handled like the
                                    ' RWNH cell: the menu is cleared and only the user-group
                                    ' remove item is added, outside drill-through results.
                                    If QueryStaticResult.ResultsMode <> GridResultsModeEnum.DRILL_THROUGH Then

                                        If PopupMenu.Items.Count > 0 Then PopupMenu.Items.Clear()
                                        Dim item_UserGroupsRemove As System.Windows.Forms.ToolStripMenuItem
                                        item_UserGroupsRemove = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0040_REMOVE_USER_GROUPS, ImageList16.Images(28), New System.EventHandler(AddressOf OnMenu_UserGroupsRemove))
                                        item_UserGroupsRemove.Name = "REMOVE_UGRH"
                                        item_UserGroupsRemove.Tag = "REMOVE_UGRH"
                                        PopupMenu.Items.Add(item_UserGroupsRemove)

                                    End If

                                End If

                                ' CONTEXT MENU - SORT
                                gr = Nothing

                                ' Every header cell that reaches this branch, including the RWNH
                                ' and UGRH marker cells, ends this part of the menu with a
                                ' separator and the Sort entry.
                                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                                PopupMenu.Items.Add(menuSort)

                            End If
                        End If
                    End If

                    ' A header-row cell over an ordinary data column adds nothing here. Example:
                    ' FixedRowCount 2, FixedColumnCount 1 and ColumnCount 4 make cells in rows 0-1
                    ' and columns 1-4 skip this block.
                    If mvarMouseRow < QueryStaticResult.FixedRowCount AndAlso _
                        mvarMouseCol >= QueryStaticResult.FixedColumnCount AndAlso _
                       mvarMouseCol < QueryStaticResult.FixedColumnCount + QueryStaticResult.ColumnCount Then

                    ElseIf mvarMouseRow < QueryStaticResult.FixedRowCount OrElse _
                                mvarMouseCol >= QueryStaticResult.FixedColumnCount + QueryStaticResult.ColumnCount Then

                        ' GROUPS
                        If Not QueryStaticResult.DoIHaveUserGroups Then

                            PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                            Dim item_UserGroupsSet As ToolStripMenuItem

                            item_UserGroupsSet = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0040_ADD_USER_GROUPS, _
                                                         Nothing, _
                                                          New System.EventHandler(AddressOf OnMenu_UserGroupsSet))
                            item_UserGroupsSet.Name = "ADD_GROUPS"
                            item_UserGroupsSet.Tag = GridQueryControl.GetUserData(mvarMouseRowInBody, mvarMouseColInBody)

                            PopupMenu.Items.Add(item_UserGroupsSet)

                        Else

                            ' With user groups present, the define item is offered only when the
                            ' clicked hierarchy header is the grouped hierarchy; for any other
                            ' cell strHierarchyUniqueName is empty and nothing is added.
                            If strHierarchyUniqueName = QueryStaticResult.UserGroupsHierarchy Then

                                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                                Dim item_UserGroupsSet1 As ToolStripMenuItem

                                item_UserGroupsSet1 = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0040_DEFINE_USER_GROUPS, _
                                                             Nothing, _
                                                              New System.EventHandler(AddressOf OnMenu_UserGroupsSet))
                                item_UserGroupsSet1.Name = "ADD_GROUPS"
                                item_UserGroupsSet1.Tag = GridQueryControl.GetUserData(mvarMouseRowInBody, mvarMouseColInBody)

                                PopupMenu.Items.Add(item_UserGroupsSet1)
                            End If
                        End If

                        ' Row numbers toggle: the add item appears when none are shown, otherwise
                        ' the remove item, and Name and Tag carry the action string to the
                        ' handler.
                        If Not QueryStaticResult.DoIHaveRowNumbers Then

                            PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())

                            Dim item_RowNumbers As ToolStripMenuItem
                            item_RowNumbers = _
                       New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0040_ADD_ROW_NUMBERS, Nothing, New System.EventHandler(AddressOf OnMenu_RowNumbersSet))
                            item_RowNumbers.Name = "ADD_RWNH"
                            item_RowNumbers.Tag = "ADD_RWNH"
                            PopupMenu.Items.Add(item_RowNumbers)
                        Else

                            ' remove ROWNUMBERS
                            Dim item_RowNumbers As ToolStripMenuItem
                            item_RowNumbers = _
                       New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0040_REMOVE_ROW_NUMBERS, ImageList16.Images(28), New System.EventHandler(AddressOf OnMenu_RowNumbersRemove))
                            item_RowNumbers.Name = "REMOVE_RWNH"
                            item_RowNumbers.Tag = "REMOVE_RWNH"
                            PopupMenu.Items.Add(item_RowNumbers)

                        End If

                        ' EXCEL MODE COLUMNS
                        If Not QueryStaticResult.DoIHaveColNumbers Then

                            PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())

                            Dim item_RowNumbers As ToolStripMenuItem
                            item_RowNumbers = _
                          New System.Windows.Forms.ToolStripMenuItem("Excel mode ON", Nothing, New System.EventHandler(AddressOf OnMenu_ColNumbersSet))
                            item_RowNumbers.Name = "ADD_CWNH"
                            item_RowNumbers.Tag = "ADD_CWNH"
                            PopupMenu.Items.Add(item_RowNumbers)

                        Else

                            ' remove COLNUMBERS
                            Dim item_RowNumbers As ToolStripMenuItem
                            item_RowNumbers = _
                            New System.Windows.Forms.ToolStripMenuItem("Excel mode OFF", ImageList16.Images(28), New System.EventHandler(AddressOf OnMenu_ColNumbersRemove))
                            item_RowNumbers.Name = "REMOVE_CWNH"
                            item_RowNumbers.Tag = "REMOVE_CWNH"
                            PopupMenu.Items.Add(item_RowNumbers)

                        End If

                    End If

                    ' The general Format cascade is built for every result that is not
                    ' drill-through.
                    If Not QueryStaticResult.ResultsMode = GridResultsModeEnum.DRILL_THROUGH Then
                        ' FORMAT
                        Dim item_Format_Notes As System.Windows.Forms.ToolStripMenuItem
                        ' Holds the merge, caption, angle, colour, measure format, bar, column,
                        ' mini-graph and notes items for the header areas.
                        item_Format_Notes = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0041_FORMAT, _
                                          Nothing)

                        Dim doWeHaveCELL As Boolean = False

                        Dim doWeHaveCOL_HEADER As Boolean = False

                        Dim doWeHaveROW_HEADER As Boolean = False

                        ' DATA CELLS
                        If mvarMouseCol >= QueryStaticResult.FixedColumnCount AndAlso _
                           mvarMouseCol < QueryStaticResult.FixedColumnCount + QueryStaticResult.ColumnCount + QueryStaticResult.SumColumnCount AndAlso _
                           mvarMouseRow < QueryStaticResult.FixedRowCount Then
                            doWeHaveCOL_HEADER = True
                        ElseIf mvarMouseCol < QueryStaticResult.FixedColumnCount AndAlso _
                               mvarMouseRow >= QueryStaticResult.FixedRowCount AndAlso _
                               mvarMouseRow < QueryStaticResult.FixedRowCount + QueryStaticResult.RowCount + QueryStaticResult.SumRowCount Then
                            doWeHaveROW_HEADER = True
                        ElseIf mvarMouseCol >= QueryStaticResult.FixedColumnCount AndAlso _
                                  mvarMouseCol < QueryStaticResult.FixedColumnCount + QueryStaticResult.ColumnCount + QueryStaticResult.SumColumnCount AndAlso _
                                  mvarMouseRow >= QueryStaticResult.FixedRowCount AndAlso _
                                  mvarMouseRow < QueryStaticResult.FixedRowCount + QueryStaticResult.RowCount + QueryStaticResult.SumRowCount Then
                            doWeHaveCELL = True
                        End If

                        ' CELLS + MERGE ROWHEADERS MEMBERS
                        If doWeHaveCELL = False Then

                            ' The label offers the opposite of bMergeRows, and both labels call
                            ' the same handler.
                            If QueryStaticResult.bMergeRows Then
                                item_Sort = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0041_UNMERGE_CELLS, Nothing, New System.EventHandler(AddressOf OnUnmergeRowheaders))

                            Else
                                item_Sort = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0041_MERGE_CELLS, Nothing, New System.EventHandler(AddressOf OnUnmergeRowheaders))

                            End If

                            item_Format_Notes.DropDownItems.Add(item_Sort)

                            ' SEPARATOR
                            item_Format_Notes.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())

                            ' Only a QueryStaticReportMember in the clicked cell becomes
                            ' menuMeasure; otherwise it stays Nothing and the builders below
                            ' receive Nothing.
                            If collection.GetUserData(mvarMouseRow, mvarMouseCol) IsNot Nothing AndAlso _
                                collection.GetUserData(mvarMouseRow, mvarMouseCol).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember) Then
                                menuMeasure = CType(collection.GetUserData(mvarMouseRow, mvarMouseCol), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                            End If

                            ' CHANGE CAPTION
                            Dim itm1 As ToolStripMenuItem
                            ' A builder failure is swallowed and the caption item is simply left
                            ' out.
                            Try
                                itm1 = menuHierarchyChangeCaptionItem(menuMeasure)
                                If Not itm1 Is Nothing Then
                                    item_Format_Notes.DropDownItems.Add(itm1)
                                End If
                            Catch ex As Exception

                            End Try

                            ' TEXT ANGLE
                            Dim iAngle1 As ToolStripMenuItem
                            ' Same handling for the text angle item: errors drop the item without
                            ' stopping the menu.
                            Try
                                iAngle1 = menuTextAngle(menuMeasure)
                                If Not iAngle1 Is Nothing Then
                                    item_Format_Notes.DropDownItems.Add(iAngle1)
                                End If
                            Catch ex As Exception

                            End Try

                            ' Colour items need a member; the header flags tell the builder
                            ' whether the click was on a column or a row header, and the separator
                            ' is added to the top-level menu, not to the cascade.
                            If Not menuMeasure Is Nothing Then
                                menuItemColor_Header = menuColorsMenuItem(menuMeasure, doWeHaveCOL_HEADER, doWeHaveROW_HEADER, True)
                                menuItemColor_Header.Tag = menuMeasure
                                item_Format_Notes.DropDownItems.Add(menuItemColor_Header)
                                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                            End If
                        End If

                        ' MEASURE FORMAT
                        Dim item_MeasureFormat As ToolStripMenuItem
                        ' Built for every non-drill-through click but added only for cells at or
                        ' past both fixed areas; unlike the body-cell version it carries no
                        ' measure in its Tag.
                        item_MeasureFormat = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0041_MEASURE_FORMAT, Nothing, New System.EventHandler(AddressOf OnFormat))
                        If mvarMouseCol >= QueryStaticResult.FixedColumnCount AndAlso _
                            mvarMouseRow >= QueryStaticResult.FixedRowCount Then
                            item_Format_Notes.DropDownItems.Add(item_MeasureFormat)
                        End If

                        ' Attached before the remaining items are appended; later additions still
                        ' show because the cascade object is shared.
                        PopupMenu.Items.Add(item_Format_Notes)

                        ' SHOW BARS

                        If MiniGraph.Active = False Then

                            item_Format_Notes.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())

                            If QueryStaticResult.bDoWeHaveBars Then

                                item_ShowBars = _
                            New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0042_REMOVE_BARS, Nothing, New System.EventHandler(AddressOf OnDrawBars))

                            Else

                                item_ShowBars = _
                           New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0042_SHOW_BARS, Nothing, New System.EventHandler(AddressOf OnDrawBars))

                            End If

                            item_Format_Notes.DropDownItems.Add(item_ShowBars)

                            ' The label offers the opposite of the current bColorizeRowsColsFirst
                            ' order, and both labels use the same handler.
                            If QueryStaticResult.bColorizeRowsColsFirst Then

                                item_ShowBars = _
                            New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0097_ROW_COL_COLORS_LAST, Nothing, New System.EventHandler(AddressOf OnColorizeRowsColsFirst_Order))

                            Else

                                item_ShowBars = _
                           New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0097_ROW_COL_COLORS_FIRST, Nothing, New System.EventHandler(AddressOf OnColorizeRowsColsFirst_Order))

                            End If
                            item_Format_Notes.DropDownItems.Add(item_ShowBars)

                        End If

                        item_Format_Notes.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
                        item_Column = menuColumnMenuItem(Nothing, True, True, True)
                        item_Format_Notes.DropDownItems.Add(item_Column)

                        PopupMenu.Items.Add(item_Format_Notes)

                        ' if measures are in column

                        If True Then

                            ' Same label switch as in the body-cell branch, so the toggle text
                            ' offers the opposite ordering mode.
                            If QueryStaticResult.DoNotSortMeasuresMiniGraph Then
                                strMesage = My.Resources.CubePlayerLocalization.Z0046_MG_GROUP_MEASURES
                            End If

                            item_Format_Notes.DropDownItems.Add(New ToolStripSeparator)

                            Dim _item_NotSortMeasures As ToolStripMenuItem
                            _item_NotSortMeasures = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0046_MG, Nothing)
                            item_Format_Notes.DropDownItems.Add(_item_NotSortMeasures)

                            item_NotSortMeasures = _
                                New System.Windows.Forms.ToolStripMenuItem(strMesage, Nothing, New System.EventHandler(AddressOf OnDoNotSortMeasures))

                            _item_NotSortMeasures.DropDownItems.Add(item_NotSortMeasures)

                            ' With an active mini-graph the single configuration item is added,
                            ' and the clear items only when RenderAdditionalCfg holds entries.
                            If MiniGraph.Active Then
                                _item_NotSortMeasures.DropDownItems.Add(New ToolStripSeparator)
                                Dim ms As ToolStripMenuItem
                                ms = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0051_MENU_SINGLE_MG_CONFIG, _
                                                                                Nothing, _
                                                                                New System.EventHandler(AddressOf OnSingleMGconfig))
                                _item_NotSortMeasures.DropDownItems.Add(ms)

                                If RenderAdditionalCfg.Count > 0 Then
                                    _item_NotSortMeasures.DropDownItems.Add(New ToolStripSeparator)
                                    Dim ms_ As ToolStripMenuItem
                                    ms_ = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0051_MENU_SINGLE_MG_CONFIG_CLEAR_SELECTED, _
                                                                                     Nothing, _
                                                                                     New System.EventHandler(AddressOf OnSingleMGconfigClearSelected))
                                    _item_NotSortMeasures.DropDownItems.Add(ms_)
                                    ms_ = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0051_MENU_SINGLE_MG_CONFIG_CLEAR_ALL, _
                                                                                     Nothing, _
                                                                                     New System.EventHandler(AddressOf OnSingleMGconfigClearAll))
                                    _item_NotSortMeasures.DropDownItems.Add(ms_)

                                End If
                            End If

                        End If

                        ' MEMBER NOTES
                        item_Format_Notes.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())

                        ' Notes submenu with one entry that opens the note editor.
                        Dim mNotes As ToolStripMenuItem
                        mNotes = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0048_NOTES, _
                                          Nothing)
                        item_Format_Notes.DropDownItems.Add(mNotes)

                        ' + accesName notes
                        item_Notes = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0048_NOTES_EDIT, _
                             Nothing, New System.EventHandler(AddressOf OnNotes))
                        mNotes.DropDownItems.Add(item_Notes)

                        ' For a column header the clicked cell's user data is cast to a report
                        ' member.
                        If doWeHaveCOL_HEADER Then
                            StaticReportCellMember = CType(collection.GetUserData(mvarMouseRow, mvarMouseCol), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember)
                        End If
                    End If

' Reached by falling through from the header menus and by the jump from the body-cell branch.
SubtotalsMenu:
                    ' Any exception in the grouping section stops adding items, and the menu is
                    ' still shown afterwards.
                    Try
                        ' The grouping submenu is built only when the results are in drill-through
                        ' mode.
                        If ResultsMode = GridResultsModeEnum.DRILL_THROUGH Then

                            Dim strSubTotalKey As String = ""

                            ' NEW SUBGRID GROUPING 
                            Dim item_GROUPING As ToolStripMenuItem
                            item_GROUPING = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING, Nothing)
                            item_GROUPING.Name = "FORMAT_x"
                            ' The Tag holds the column index read from GridQueryControl at this
                            ' moment, as text.
                            item_GROUPING.Tag = GridQueryControl.MouseCol.ToString

                            PopupMenu.Items.Add(item_GROUPING)

                            Dim item_SUBTOTALS As ToolStripMenuItem

                            Dim memberSubTotal As String = ""
                            ' The subtotal key for the clicked column is computed from the grid
                            ' starting at FixedRowCount; it serves as the SubTotalsColTypes lookup
                            ' key and as the first part of later Tags.
                            memberSubTotal = QueryStaticResult.GetFastMembersSubTotals(collection, QueryStaticResult.FixedRowCount, mvarMouseColInBody, Nothing)

                            strSubTotalKey = memberSubTotal

                            ' When subtotals sit at the table top, the item offers moving them
                            ' below, otherwise above; both use one handler and carry the column
                            ' index.
                            If QueryStaticResult.bIsSubtotalAtTableTop Then
                                ' subtotals BELOW
                                item_SUBTOTALS = _
                                    New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0057_SUBTOTALS_BELOW, Nothing, New System.EventHandler(AddressOf OnMenuSetSubtotalAboveBelow))
                                item_SUBTOTALS.Tag = GridQueryControl.MouseCol.ToString

                                item_GROUPING.DropDownItems.Add(item_SUBTOTALS)

                                item_GROUPING.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())

                            Else


                                ' subtotals ABOVE
                                item_SUBTOTALS = _
                                    New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0057_SUBTOTALS_ABOVE, Nothing, New System.EventHandler(AddressOf OnMenuSetSubtotalAboveBelow))
                                item_SUBTOTALS.Tag = GridQueryControl.MouseCol.ToString

                                item_GROUPING.DropDownItems.Add(item_SUBTOTALS)

                                item_GROUPING.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())

                            End If

                            ' With a grouping column set, the label shows its number. Example:
                            ' SubtotalsGroupingColumn 3 appends " (3)" to the label.
                            If QueryStaticResult.DoIHaveSubtotalsGrouping Then
                                Dim gColNr As Integer
                                gColNr = QueryStaticResult.SubtotalsGroupingColumn
                                item_SUBTOTALS = _
                                    New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING_BY & " (" & gColNr.ToString & ")", ImageList16.Images(168), New System.EventHandler(AddressOf OnMenuSetGroupingCol))
                            Else
                                item_SUBTOTALS = _
                                    New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING_SET, Nothing, New System.EventHandler(AddressOf OnMenuSetGroupingCol))
                            End If

                            ' Tag format is key, "||||", column. Example: key "A" and mouse column
                            ' 4 give "A||||4".
                            item_SUBTOTALS.Tag = strSubTotalKey & "||||" & GridQueryControl.MouseCol.ToString
                            item_GROUPING.DropDownItems.Add(item_SUBTOTALS)

                            ' CLEAR GROUPING
                            If QueryStaticResult.DoIHaveSubtotalsGrouping Then

                                item_SUBTOTALS = _
                                    New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_GROUPING_CLEAR, ImageList16.Images(28), New System.EventHandler(AddressOf OnMenuGroupingColClear))
                                item_SUBTOTALS.Tag = GridQueryControl.MouseCol.ToString
                                item_GROUPING.DropDownItems.Add(item_SUBTOTALS)

                            End If

                            item_GROUPING.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())

                            ' A stored type is split on "|€|€|" and used only when exactly two
                            ' parts result. Example: "X|€|€|Avg" gives strColType "Avg"; a value
                            ' without the delimiter leaves "Bla".
                            If QueryStaticResult.DoIHaveSubtotalsColumnsType Then
                                If QueryStaticResult.SubTotalsColTypes.Contains(strSubTotalKey) Then

                                    Dim npstr1() As String
                                    npstr1 = Split(CType(QueryStaticResult.SubTotalsColTypes(strSubTotalKey), String), "|€|€|", , CompareMethod.Binary)

                                    If npstr1.Length = 2 Then
                                        strColType = npstr1(1)
                                    End If
                                End If
                            End If

                            ' The item matching strColType gets ImageList16.Images(168) and the
                            ' others no image, so at most one of Sum, Count and Avg is marked.
                            If strColType = "Sum" Then
                                item_SUBTOTALS = _
                                    New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_SUM, ImageList16.Images(168), New System.EventHandler(AddressOf OnMenuSubTotalsSum))
                            Else
                                item_SUBTOTALS = _
                                    New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_SUM, Nothing, New System.EventHandler(AddressOf OnMenuSubTotalsSum))
                            End If
                            item_SUBTOTALS.Tag = strSubTotalKey & "||||" & GridQueryControl.MouseCol.ToString
                            item_GROUPING.DropDownItems.Add(item_SUBTOTALS)


                            ' Count item built the same way, marked only when the stored type is
                            ' "Count".
                            If strColType = "Count" Then
                                item_SUBTOTALS = _
                                    New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_COUNT, ImageList16.Images(168), New System.EventHandler(AddressOf OnMenuSubTotalsCount))
                            Else
                                item_SUBTOTALS = _
                                    New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_COUNT, Nothing, New System.EventHandler(AddressOf OnMenuSubTotalsCount))
                            End If
                            item_SUBTOTALS.Tag = strSubTotalKey & "||||" & GridQueryControl.MouseCol.ToString
                            item_GROUPING.DropDownItems.Add(item_SUBTOTALS)

                            ' Average item built the same way, marked only when the stored type is
                            ' "Avg".
                            If strColType = "Avg" Then
                                item_SUBTOTALS = _
                                    New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_AVERAGE, ImageList16.Images(168), New System.EventHandler(AddressOf OnMenuSubTotalsAvg))
                            Else
                                item_SUBTOTALS = _
                                    New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_AVERAGE, Nothing, New System.EventHandler(AddressOf OnMenuSubTotalsAvg))
                            End If
                            item_SUBTOTALS.Tag = strSubTotalKey & "||||" & GridQueryControl.MouseCol.ToString
                            item_GROUPING.DropDownItems.Add(item_SUBTOTALS)


                            ' CLEAR SUBTOTAL TYPES
                            If QueryStaticResult.DoIHaveSubtotalsColumnsType Then

                                item_GROUPING.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
                                item_SUBTOTALS = _
                                    New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0039_COL_SUM_ALL, Nothing, New System.EventHandler(AddressOf OnMenuSubTotalsClearAll))
                                item_SUBTOTALS.Tag = strSubTotalKey & "||||" & GridQueryControl.MouseCol.ToString
                                item_GROUPING.DropDownItems.Add(item_SUBTOTALS)

                            End If

                            ' The event's client point is converted to screen coordinates so the
                            ' menu opens at the cursor.
                            PopupMenu.Show(collection.PointToScreen(New System.Drawing.Point(e.X, e.Y)))

                        End If

                    Catch ex As Exception

                    End Try

                    ' Shown for each right click that got this far, whatever region built the
                    ' menu.
                    PopupMenu.Show(collection.PointToScreen(New System.Drawing.Point(e.X, e.Y)))


                Case MouseButtons.Left

                    ' A left click ends here when mvarPerFormsort is False; otherwise the handler
                    ' does nothing more.
                    If Not mvarPerFormsort Then Exit Sub

            End Select

        End Sub

#End Region

    End Class
End Namespace
