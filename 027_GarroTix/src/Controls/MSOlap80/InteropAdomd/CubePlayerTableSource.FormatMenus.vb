' Builds the "Format" submenu that is appended to the grid's right-click PopupMenu for a clicked
' cell member. FormatMenues is the entry point: it records the member in menuFastMember and picks
' a layout from the cell kind string, the mini-graph state and the results mode. It then assembles
' the submenu from the builder functions below, which cover columns, rows, mini-graph, hierarchy
' text angle and hierarchy caption. Each builder returns a newly created ToolStripMenuItem and
' leaves PopupMenu alone, so only FormatMenues adds to the popup. Toggle items read the current
' state from QueryTableResult or the table style and show the label for the opposite action.
Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdParser
Imports GarroTixDialogs
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution.Parsing
Imports GarroTix.Dialogs
Imports Microsoft.AnalysisServices

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource

#Region " Properties "

#End Region


#Region " Sub-menues "

    ''' <summary>
    ''' Adds a separator plus one Format submenu to PopupMenu, or nothing at all. CCS selects the
    ''' layout: "DIMENSIONS" gets the hierarchy-oriented layout, and any other value goes to the
    ''' measure or cell layout, where "NOMEASURE" drops the measure-format item.
    ''' </summary>
    Private Sub FormatMenues(myMdxTableCellMember As AdomdClient.Member, CCS As String)
        ' In raw-data mode the method adds nothing, so the popup has no Format entry for raw
        ' results.
        If QueryTableResult.ResultsMode <> GridResultsModeEnum.RawData Then


            ' This must be set before menuTextAngle runs, because that builder resolves the
            ' hierarchy from menuFastMember rather than from its own parameter.
            Me.menuFastMember = myMdxTableCellMember

            Dim strLoc As String = My.Resources.CubePlayerLocalization.Z0046_MG_DO_NOT_GROUP_MEASURES

            ' The comparison is an exact string match, so a value such as "Dimensions" falls
            ' through to the Else branch.
            If CCS = "DIMENSIONS" Then
                PopupMenu.Items.Add(New ToolStripSeparator)
                Dim mnuFormat1 As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0041_FORMAT, Nothing)

                ' While the mini-graph is active, the dimension layout skips caption, bars, colour
                ' order and the column and row submenus, and only the mini-graph submenu can be
                ' added.
                If Not MiniGraph.Active Then
                    Dim mnuChangeCaption As ToolStripMenuItem = menuHierarchyChangeCaptionItem(myMdxTableCellMember)
                    ' The caption builder always returns an item, so in practice this adds the
                    ' Rename submenu whenever the mini-graph is inactive.
                    If mnuChangeCaption IsNot Nothing Then mnuFormat1.DropDownItems.Add(mnuChangeCaption)

                    ' This checks the control's own ResultsMode, which is a different property
                    ' from the QueryTableResult.ResultsMode tested on entry.
                    If ResultsMode <> GridResultsModeEnum.RawData Then
                        mnuFormat1.DropDownItems.Add(New ToolStripSeparator)
                        Dim mnuItem As ToolStripItem
                        ' This is a toggle: when bars are already drawn the item offers removal,
                        ' otherwise it offers showing them, and both labels route to OnDrawBars.
                        If QueryTableResult.bDoWeHaveBars Then
                            mnuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0042_REMOVE_BARS, Nothing, AddressOf OnDrawBars)
                        Else
                            mnuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0042_SHOW_BARS, Nothing, AddressOf OnDrawBars)
                        End If
                        mnuFormat1.DropDownItems.Add(mnuItem)

                        ' The label names the order the user would switch to. When row and column
                        ' colours currently apply first, the item offers "last".
                        If QueryTableResult.bColorizeRowsColsFirst Then
                            mnuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0097_ROW_COL_COLORS_LAST, Nothing, AddressOf OnColorizeRowsColsFirst_Order)
                        Else
                            mnuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0097_ROW_COL_COLORS_FIRST, Nothing, AddressOf OnColorizeRowsColsFirst_Order)
                        End If
                        mnuFormat1.DropDownItems.Add(mnuItem)
                    End If

                    Dim menu1 As ToolStripMenuItem = menuColumnMenuItem(myMdxTableCellMember)
                    mnuFormat1.DropDownItems.Add(New ToolStripSeparator)
                    mnuFormat1.DropDownItems.Add(menu1)

                    Dim menu2 As ToolStripMenuItem = menuRowMenuItem(myMdxTableCellMember)
                    mnuFormat1.DropDownItems.Add(New ToolStripSeparator)
                    mnuFormat1.DropDownItems.Add(menu2)

                End If

                ' The version check compares strings, not numbers. For example "2.7" passes and
                ' "2.6" does not, so the mini-graph submenu only appears for version strings that
                ' sort after "2.6".
                If CPVersionSet > "2.6" Then

                    mnuFormat1.DropDownItems.Add(New ToolStripSeparator)

                    Dim mnuItem As ToolStripMenuItem = menuMiniGraphMenuItem(myMdxTableCellMember)
                    mnuFormat1.DropDownItems.Add(mnuItem)
                End If

                ' The Format item is added to the popup only after all of its children are built,
                ' so it never appears half-filled.
                PopupMenu.Items.Add(mnuFormat1)

            Else

                ' The Else part runs only when the mini-graph is active and CCS is not "MEASURES".
                ' In every other case this branch adds nothing to the popup.
                If Not MiniGraph.Active OrElse CCS = "MEASURES" Then
                    ' OK
                Else
                    PopupMenu.Items.Add(New ToolStripSeparator)

                    Dim mnuFormat1 As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0041_FORMAT, Nothing)

                    ' For "NOMEASURE" cells there is no measure to format, so the measure-format
                    ' item and its separator are left out.
                    If CCS <> "NOMEASURE" Then
                        Dim mnuProperties As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0041_MEASURE_FORMAT, Nothing,
                                                                   AddressOf OnFormat)
                        ' The Tag carries the clicked member on the item that OnFormat is bound
                        ' to.
                        mnuProperties.Tag = myMdxTableCellMember
                        mnuFormat1.DropDownItems.Add(mnuProperties)


                        mnuFormat1.DropDownItems.Add(New ToolStripSeparator)

                    End If
                    Dim menuNullZeros As ToolStripMenuItem
                    ' The label describes the change a click would make. If NULLs are currently
                    ' replaced with zeros, the item offers going back to NULL.
                    If QueryTableResult.IsItReplaceNULLwithZeros Then
                        menuNullZeros = New ToolStripMenuItem("0.00 --> NULL", Nothing, AddressOf OnNULLtoZeros)
                    Else
                        menuNullZeros = New ToolStripMenuItem("NULL --> 0.00", Nothing, AddressOf OnNULLtoZeros)
                    End If
                    menuNullZeros.Tag = myMdxTableCellMember
                    mnuFormat1.DropDownItems.Add(menuNullZeros)


                    ' menuTextAngle returns Nothing when no hierarchy can be resolved, so the item
                    ' is added only if one was found.
                    Dim menuTextAngle1 As ToolStripMenuItem = menuTextAngle(myMdxTableCellMember)
                    If menuTextAngle1 IsNot Nothing Then
                        mnuFormat1.DropDownItems.Add(menuTextAngle1)
                    End If

                    If Not MiniGraph.Active Then


                        If ResultsMode <> GridResultsModeEnum.RawData Then

                            mnuFormat1.DropDownItems.Add(New ToolStripSeparator)

                            Dim mnuItem As ToolStripItem
                            If QueryTableResult.bDoWeHaveBars Then
                                mnuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0042_REMOVE_BARS, Nothing, AddressOf OnDrawBars)
                            Else
                                mnuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0042_SHOW_BARS, Nothing, AddressOf OnDrawBars)
                            End If
                            mnuFormat1.DropDownItems.Add(mnuItem)

                            If QueryTableResult.bColorizeRowsColsFirst Then
                                mnuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0097_ROW_COL_COLORS_LAST, Nothing, AddressOf OnColorizeRowsColsFirst_Order)
                            Else
                                mnuItem = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0097_ROW_COL_COLORS_FIRST, Nothing, AddressOf OnColorizeRowsColsFirst_Order)
                            End If
                            mnuFormat1.DropDownItems.Add(mnuItem)

                        End If

                    End If

                    ' This uses the same string version gate as the dimension layout.
                    If CPVersionSet > "2.6" Then

                        mnuFormat1.DropDownItems.Add(New ToolStripSeparator)

                        Dim mnuItem As ToolStripMenuItem = menuMiniGraphMenuItem(myMdxTableCellMember)
                        mnuFormat1.DropDownItems.Add(mnuItem)
                    End If

                    ' In this layout the column and row submenus are always added, each preceded
                    ' by a separator.
                    Dim menu1 As ToolStripMenuItem = menuColumnMenuItem(myMdxTableCellMember)
                    mnuFormat1.DropDownItems.Add(New ToolStripSeparator)
                    mnuFormat1.DropDownItems.Add(menu1)

                    Dim menu2 As ToolStripMenuItem = menuRowMenuItem(myMdxTableCellMember)
                    mnuFormat1.DropDownItems.Add(New ToolStripSeparator)
                    mnuFormat1.DropDownItems.Add(menu2)

                    mnuFormat1.DropDownItems.Add(New ToolStripSeparator)

                    ' The Notes submenu holds a single edit item bound to OnNotes.
                    Dim mnuFormat2 As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0048_NOTES, Nothing)
                    mnuFormat1.DropDownItems.Add(mnuFormat2)
                    Dim mnuProperties2 As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0048_NOTES_EDIT, Nothing,
                                                                AddressOf OnNotes)
                    mnuFormat2.DropDownItems.Add(mnuProperties2)

                    PopupMenu.Items.Add(mnuFormat1)

                End If
            End If


        End If
    End Sub

    ''' <summary>
    ''' Builds the Columns submenu. The optional flags switch off the frozen, width/wrap and hide
    ''' groups. Separators are placed so that a group is only followed by one when a later group is
    ''' enabled, which avoids a trailing separator; the single exception is the separator after the
    ''' width items, which is always added.
    ''' </summary>
    Private Function menuColumnMenuItem(myMdxTableCellMember As AdomdClient.Member, Optional showFrozen As Boolean = True, Optional showWidth As Boolean = True, Optional showHide As Boolean = True) As ToolStripMenuItem

        Dim mnuFormatCol As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0073_COLUMNS, Nothing)
        mnuFormatCol.Tag = myMdxTableCellMember
        mnuFormatCol.Name = "Columns"

        ' The colours submenu is offered only when drilling is on columns and not on cells.
        If myDrillOnColumns AndAlso False = myDrillOnCells Then

            Dim mnuColorsRow As ToolStripMenuItem = menuColorsMenuItem(myMdxTableCellMember, True, True, True)

            mnuFormatCol.DropDownItems.Add(mnuColorsRow)
            mnuFormatCol.DropDownItems.Add(New ToolStripSeparator)
        End If

        If showFrozen Then
            Dim mnuFormatColFrozen1 As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0042_SET_FROZEN, Nothing,
                                                            AddressOf OnFrozenColumns)
            mnuFormatCol.DropDownItems.Add(mnuFormatColFrozen1)

            ' The separator after Set Frozen is added only if a width or hide group follows.
            If showHide Or showWidth Then
                mnuFormatCol.DropDownItems.Add(New ToolStripSeparator)
            End If
        End If

        If showWidth Then
            Dim mnuFormatColReset As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0065_SET_COLUMN_WIDTH, Nothing,
                                                        AddressOf OnSetColumnsWidth)
            mnuFormatCol.DropDownItems.Add(mnuFormatColReset)

            mnuFormatColReset = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0065_RESET_COLUMN_WIDTH, Nothing,
                                                        AddressOf OnResetColumnsWidth)
            mnuFormatCol.DropDownItems.Add(mnuFormatColReset)

            mnuFormatCol.DropDownItems.Add(New ToolStripSeparator)

            Dim mnuFormatColWrap As ToolStripMenuItem
            ' Only the exact value "TRUE" for the style key "colum_wrap_" counts as wrapping on,
            ' which shows "wrap off". Any other value shows "wrap on".
            If IQueryTableStyle.GetValue(Of String)("colum_wrap_") = "TRUE" Then
                mnuFormatColWrap = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0073_WRAP_OFF, Nothing,
                                                        AddressOf OnWrapColumnsText)
            Else
                mnuFormatColWrap = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0073_WRAP_ON, Nothing,
                                                        AddressOf OnWrapColumnsText)
            End If
            mnuFormatCol.DropDownItems.Add(mnuFormatColWrap)

            If showHide Then
                mnuFormatCol.DropDownItems.Add(New ToolStripSeparator)
            End If

        End If

        If showHide Then
            Dim mnuFormatColHide As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0060_HIDE, Nothing,
                                                        AddressOf OnHideColumn)
            mnuFormatColHide.Tag = myMdxTableCellMember
            mnuFormatColHide.Name = "Hide column"
            mnuFormatCol.DropDownItems.Add(mnuFormatColHide)

            ' The Unhide item is considered only when the selection spans more than one column,
            ' that is, when c1 differs from c2.
            If (GridQueryControl.Selection.c1 <> GridQueryControl.Selection.c2) Then
                Dim iFromIdx As Int32 = GridQueryControl.Selection.c1
                Dim iToIdx As Int32 = GridQueryControl.Selection.c2

                Dim bCanUseMenu As Boolean = False
                Dim bIsSomeHiddenInSelection As Boolean = False

                ' With the default step the loop runs only when c1 <= c2. Any single hidden column
                ' in the range is enough to offer Unhide. For example, with c1 = 2 and c2 = 5, a
                ' hidden column 4 adds the item.
                For nFOR As Integer = iFromIdx To iToIdx
                    If GridQueryControl.Cols(nFOR).Visible = False Then
                        bIsSomeHiddenInSelection = True
                    End If
                Next nFOR

                If bIsSomeHiddenInSelection Then
                    Dim mnuFormatColHideS As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0060_UNHIDE, Nothing,
                                                            AddressOf OnUnHideColumn)
                    mnuFormatColHideS.Tag = myMdxTableCellMember
                    mnuFormatColHideS.Name = "Unhide column"
                    mnuFormatCol.DropDownItems.Add(mnuFormatColHideS)
                End If

            End If

            ' "Unhide all" depends on the result's hidden-column list, not on the current
            ' selection, so it can appear even when nothing in the selection is hidden.
            If QueryTableResult.DoWeHaveHidenColsList Then

                mnuFormatCol.DropDownItems.Add(New ToolStripSeparator)

                Dim mnuFormatColHideAll As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0060_UNHIDE_ALL, Nothing,
                                                        AddressOf OnUnHideAllColumns)
                mnuFormatColHideAll.Tag = myMdxTableCellMember
                mnuFormatColHideAll.Name = "Unhide all"
                mnuFormatCol.DropDownItems.Add(mnuFormatColHideAll)
            End If

        End If

        ' The function result is set by assigning to the function name rather than through Return.
        menuColumnMenuItem = mnuFormatCol
    End Function

    ''' <summary>
    ''' Builds the Rows submenu. It contains the merge toggle, an optional colours submenu, an
    ''' optional Height submenu of reset items, and the row wrap toggle. The showFrozen and showHide
    ''' flags add no items here.
    ''' </summary>
    Private Function menuRowMenuItem(myMdxTableCellMember As AdomdClient.Member, Optional showFrozen As Boolean = True, Optional showWidth As Boolean = True, Optional showHide As Boolean = True) As ToolStripMenuItem

        Dim mnuRows As New ToolStripMenuItem("Height", Nothing)

        Dim mnuFormatRow As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0073_ROWS, Nothing)
        mnuFormatRow.Tag = myMdxTableCellMember
        mnuFormatRow.Name = "ROWs"
        Dim mnuFormatRowHeightClear As ToolStripMenuItem = Nothing
        Dim mnuFormatRowReset As ToolStripMenuItem = Nothing
        ' Both labels are bound to OnUnmergeRowheaders, so the single handler serves merging and
        ' unmerging. The text reflects bMergeRows: when rows are merged, the item offers unmerge.
        If bMergeRows = True Then
            Dim mnuMergeRows As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0041_UNMERGE_CELLS, Nothing,
                                                        AddressOf OnUnmergeRowheaders)
            mnuFormatRow.DropDownItems.Add(mnuMergeRows)
        Else
            Dim mnuMergeRows As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0041_MERGE_CELLS, Nothing,
                                                        AddressOf OnUnmergeRowheaders)
            mnuFormatRow.DropDownItems.Add(mnuMergeRows)
        End If

        mnuFormatRow.DropDownItems.Add(New ToolStripSeparator)

        ' This mirrors the column rule: the colours submenu appears only when drilling on rows and
        ' not on cells.
        If myDrillOnRows AndAlso False = myDrillOnCells Then
            Dim mnuColorsRow As ToolStripMenuItem = menuColorsMenuItem(myMdxTableCellMember, True, True, True)

            mnuFormatRow.DropDownItems.Add(mnuColorsRow)

            mnuFormatRow.DropDownItems.Add(New ToolStripSeparator)
        End If

        ' The Height submenu collects up to two reset items. "Rows Reset" appears when the result
        ' reports a row height, and "Row Reset" appears when RowHeightCollection has at least one
        ' entry.
        If QueryTableResult.DoWeHaveRowheight Then
            mnuFormatRowHeightClear = New ToolStripMenuItem("Rows Reset", Nothing,
                                                        AddressOf OnRowsReset)
            mnuRows.DropDownItems.Add(mnuFormatRowHeightClear)
        End If

        If QueryTableResult.RowHeightCollection.Count > 0 Then
            mnuFormatRowReset = New ToolStripMenuItem("Row Reset", Nothing,
                                                        AddressOf OnRowReset)
            mnuRows.DropDownItems.Add(mnuFormatRowReset)
        End If

        ' The Height submenu and its separator are attached only if at least one reset item was
        ' created, so an empty Height entry never shows.
        If mnuFormatRowReset IsNot Nothing OrElse mnuFormatRowHeightClear IsNot Nothing Then
            mnuFormatRow.DropDownItems.Add(mnuRows)

            mnuFormatRow.DropDownItems.Add(New ToolStripSeparator)
        End If

        ' NO COLUMNS TO FREEZE
        If showFrozen Then
        End If

        If showWidth Then
            Dim mnuFormatRowWrap As ToolStripMenuItem
            ' Row wrapping uses the style key "row_wrap_" with the same exact "TRUE" test as
            ' columns.
            If IQueryTableStyle.GetValue(Of String)("row_wrap_") = "TRUE" Then
                mnuFormatRowWrap = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0073_WRAP_OFF, Nothing,
                                                        AddressOf OnWrapRowsText)
            Else
                mnuFormatRowWrap = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0073_WRAP_ON, Nothing,
                                                        AddressOf OnWrapRowsText)
            End If
            mnuFormatRow.DropDownItems.Add(mnuFormatRowWrap)
        End If

        If showHide Then
        End If

        menuRowMenuItem = mnuFormatRow

    End Function


    ''' <summary>
    ''' Builds the mini-graph submenu. The grouping toggle is always present. The per-cell config,
    ''' the row-merging column and the clear items appear only while the mini-graph is active. The
    ''' optional flags do not change the output.
    ''' </summary>
    Private Function menuMiniGraphMenuItem(myMdxTableCellMember As AdomdClient.Member,
                                           Optional showFrozen As Boolean = True, Optional showWidth As Boolean = True,
                                           Optional showHide As Boolean = True) _
                                           As ToolStripMenuItem

        Dim strLoc As String = My.Resources.CubePlayerLocalization.Z0046_MG_DO_NOT_GROUP_MEASURES
        ' The label defaults to "do not group measures". It switches to "group measures" when
        ' DoNotSortMeasuresMiniGraph is already set, so the item always offers the opposite state.
        If QueryTableResult.DoNotSortMeasuresMiniGraph = True Then
            strLoc = My.Resources.CubePlayerLocalization.Z0046_MG_GROUP_MEASURES
        End If

        Dim mnuMG As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0046_MG, Nothing)

        Dim menuToggleGrouping1 As New ToolStripMenuItem(strLoc, Nothing, AddressOf OnDoNotSortMeasures)
        mnuMG.DropDownItems.Add(menuToggleGrouping1)

        If MiniGraph.Active Then

            mnuMG.DropDownItems.Add(New ToolStripSeparator)

            Dim mnuProperties1 As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0051_MENU_SINGLE_MG_CONFIG, Nothing, AddressOf OnSingleMGconfig)
            mnuMG.DropDownItems.Add(mnuProperties1)

            ' The row-merging-column item is offered only when the mouse is past the fixed columns
            ' after applying the grid correction. For example, with FixedColumnCount 2 and a
            ' correction of 1, mouse columns 3 and above qualify.
            If mvarMouseCol >= QueryTableResult.FixedColumnCount + GridColumnNumberCorrection Then
                mnuMG.DropDownItems.Add(New ToolStripSeparator)

                Dim menuMiniGraph_SetRowMergingColumn As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0094_MG_ROWS_COLUMN_TO_MERGE, Nothing,
                                                            AddressOf OnMiniGraph_SetRowMergingColumn)
                mnuMG.DropDownItems.Add(menuMiniGraph_SetRowMergingColumn)
            End If


            ' The clear items only make sense when per-cell render configs exist, so they are
            ' shown only when RenderAdditionalCfg is non-empty.
            If Me.RenderAdditionalCfg.Count > 0 Then
                mnuMG.DropDownItems.Add(New ToolStripSeparator)

                Dim mnuProperties2 As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0051_MENU_SINGLE_MG_CONFIG_CLEAR_SELECTED, ImageList16.Images(28), AddressOf OnSingleMGconfigClearSelected)
                mnuMG.DropDownItems.Add(mnuProperties2)
                Dim mnuProperties3 As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0051_MENU_SINGLE_MG_CONFIG_CLEAR_ALL, ImageList16.Images(36), AddressOf OnSingleMGconfigClearAll)
                mnuMG.DropDownItems.Add(mnuProperties3)
            End If

        End If

        menuMiniGraphMenuItem = mnuMG
    End Function

    ''' <summary>
    ''' Returns the hierarchy text-format submenu, or Nothing when no hierarchy can be resolved. The
    ''' myMdxTableCellMember parameter is not read. The hierarchy comes from menuFastMember's level
    ''' in mvarCurrentCube and falls back to menuHierarchy.
    ''' </summary>
    Private Function menuTextAngle(myMdxTableCellMember As AdomdClient.Member) As ToolStripMenuItem

        Dim myLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim myHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = Nothing

        ' HIERARCHY TEXT ANGLE
        If Not (menuFastMember Is Nothing) Then
            ' The level is looked up by its name string in the current cube. If the lookup yields
            ' Nothing, the code falls back to menuHierarchy below.
            myLevel = mvarCurrentCube.GetLevelFromString(menuFastMember.LevelName)
            If myLevel IsNot Nothing Then
                myHierarchy = myLevel.Heirarchy
            End If
        End If
        If myHierarchy Is Nothing Then
            myHierarchy = menuHierarchy
        End If
        If myHierarchy Is Nothing Then
            Return Nothing
        Else

            Dim mnuTextAngle As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0092_HIERARCHY_TEXT_FORMAT, Nothing)
            ' The resolved hierarchy goes into the Tag of every item, so each handler gets the
            ' same hierarchy.
            mnuTextAngle.Tag = myHierarchy

            Dim menuTextAngleSet As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0092_HIERARCHY_TEXT_FORMAT_SET, Nothing,
                                                        AddressOf OnTextAngleSet)
            menuTextAngleSet.Tag = myHierarchy
            mnuTextAngle.DropDownItems.Add(menuTextAngleSet)
            mnuTextAngle.DropDownItems.Add(New ToolStripSeparator)

            ' There are two reset scopes. OnTextAngleResetOneHierarchy covers the tagged
            ' hierarchy, and OnTextAngleReset covers the "all hierarchies" entry.
            Dim menuTextAngleReset As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0092_HIERARCHY_TEXT_FORMAT_REMOVE_THIS_HIERARCHY_FORMAT, Nothing,
                                                        AddressOf OnTextAngleResetOneHierarchy)
            menuTextAngleReset.Tag = myHierarchy
            mnuTextAngle.DropDownItems.Add(menuTextAngleReset)

            Dim menuTextAngleResetAll As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0092_HIERARCHY_TEXT_FORMAT_REMOVE_ALL_HIERARCHIES_FORMAT, Nothing,
                                                        AddressOf OnTextAngleReset)
            menuTextAngleResetAll.Tag = myHierarchy
            mnuTextAngle.DropDownItems.Add(menuTextAngleResetAll)

            Return mnuTextAngle
        End If
    End Function

    ''' <summary>
    ''' Always returns a Rename submenu with set and reset items, even when menuHierarchy is
    ''' Nothing. The Tags then hold Nothing, and the member parameter is not read.
    ''' </summary>
    Private Function menuHierarchyChangeCaptionItem(myMdxTableCellMember As AdomdClient.Member) As ToolStripMenuItem

        Dim menuTextAngle As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0085_RENAME, Nothing)
        ' All three items take their Tag from the menuHierarchy field, so it must be assigned
        ' before the popup is built for the caption handlers to see the right hierarchy.
        menuTextAngle.Tag = menuHierarchy

        Dim menuTextAngleSet As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0086_SET_HIERARCHY_NAME, Nothing,
                                                    AddressOf OnHierarchyChangeCaption)
        menuTextAngleSet.Tag = menuHierarchy
        menuTextAngle.DropDownItems.Add(menuTextAngleSet)


        Dim menuTextAngleReset As New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z0086_RESET_HIERARCHY_NAME, Nothing,
                                                    AddressOf OnHierarchyChangeCaptionReset)
        menuTextAngleReset.Tag = menuHierarchy
        menuTextAngle.DropDownItems.Add(menuTextAngleReset)

        Return menuTextAngle

    End Function


#End Region

End Class
End Namespace
