' Builds the Format context-menu tree for the cube player's result grid and handles one subtotal
' command. FormatMenuesFull is the entry point: it reads the cell-kind string and the current
' QueryTableResult flags (merge, bars, colors, hidden columns, mini graph state), calls the helper
' builders for each submenu and appends the result to PopupMenu. Each builder returns a new
' ToolStripMenuItem whose children are wired to handlers elsewhere in the class and tagged with
' the clicked member or menuHierarchy, so those handlers can recover what was right-clicked.
' OnMenuSubTotalsCount registers a Count subtotal type, saves it through IQueryTableStyle, clears
' the grid's subtotals and re-renders the results in table view.
Option Strict Off

#Region "Imports"

Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.FlexGridHelper
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.SQLEditor
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports System.Math
Imports GarroTix.My.Resources
#End Region

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements IQueryGridSyle

#Region "Declarations"

#End Region

#Region "Hierarchy"

        ''' <summary>
        ''' Returns a Rename submenu with a set entry and a reset entry; all three items carry
        ''' menuHierarchy as Tag instead of the passed member, so the handlers read the hierarchy
        ''' from the Tag. A non-null item is returned on every path.
        ''' </summary>
        Private Function menuHierarchyChangeCaptionItem(ByVal myMdxTableCellMember As QueryTableParserMember) As ToolStripMenuItem
            Dim result As ToolStripMenuItem
            result = New ToolStripMenuItem(CubePlayerLocalization.Z0085_RENAME)
            result.Tag = menuHierarchy
            Dim mi As ToolStripMenuItem

            mi = New ToolStripMenuItem(CubePlayerLocalization.Z0086_SET_HIERARCHY_NAME, Nothing, New EventHandler(AddressOf OnHierarchyChangeCaption))
            mi.Tag = menuHierarchy

            result.DropDownItems.Add(mi)

            mi = New ToolStripMenuItem(CubePlayerLocalization.Z0086_RESET_HIERARCHY_NAME, Nothing, New EventHandler(AddressOf OnHierarchyChangeCaptionReset))
            mi.Tag = menuHierarchy
            result.DropDownItems.Add(mi)

            Return result
        End Function
        ''' <summary>
        ''' Builds a submenu with fixed, non-localized captions whose two children switch row
        ''' merging on and off through OnMergeRowsMode and OnUnMergeRowsMode; every item is tagged
        ''' with menuHierarchy.
        ''' </summary>
        Private Function menuRowHIerarhiesMerge(ByVal myMdxTableCellMember As Microsoft.AnalysisServices.AdomdClient.Member) As ToolStripMenuItem
            Dim result As ToolStripMenuItem
            Dim tempmenu As ToolStripMenuItem
            result = New ToolStripMenuItem("Merge hierarchies")
            result.Tag = menuHierarchy

            tempmenu = New ToolStripMenuItem("Merge", Nothing, New EventHandler(AddressOf OnMergeRowsMode))
            tempmenu.Tag = menuHierarchy

            result.DropDownItems.Add(tempmenu)

            tempmenu = New ToolStripMenuItem("Unmerge", Nothing, New EventHandler(AddressOf OnUnMergeRowsMode))
            tempmenu.Tag = menuHierarchy
            result.DropDownItems.Add(tempmenu)

            Return result
        End Function

#End Region

#Region "Color"

        ''' <summary>
        ''' Overload for an ADOMD Member: the parent item has no click handler of its own, so color
        ''' formatting starts from its first child; a Clear submenu is appended only when the result
        ''' holds row or column colors.
        ''' </summary>
        Private Function menuColorsMenuItem(ByVal myMdxTableCellMember As Microsoft.AnalysisServices.AdomdClient.Member, Optional showFrozen As Boolean = True, Optional showWidth As Boolean = True, Optional showHide As Boolean = True) As ToolStripMenuItem
            Dim myDoNotGroupMeasures As String = CubePlayerLocalization.Z0046_MG_DO_NOT_GROUP_MEASURES
            Dim result, mi As ToolStripMenuItem
            mi = New ToolStripMenuItem(CubePlayerLocalization.Z0041_COLORS)
            mi.Tag = myMdxTableCellMember

            result = New ToolStripMenuItem(CubePlayerLocalization.Z0041_COLORS, Nothing, New EventHandler(AddressOf OnFormatColor))
            result.Tag = myMdxTableCellMember
            mi.DropDownItems.Add(result)

            If QueryTableResult.DoIHaveRowColors Or QueryTableResult.DoIHaveColumnColors Then

                Dim mim As ToolStripMenuItem
                mim = New ToolStripMenuItem(String.Concat(CubePlayerLocalization.Z0041_CLEAR, " ..."))

                ' Clearing column colors is offered only while drilling on columns and column
                ' colors exist; the row entry below follows the same rule, while Clear all is
                ' always added, so the Clear submenu is never empty.
                If myDrillOnColumns AndAlso QueryTableResult.DoIHaveColumnColors Then
                    result = New ToolStripMenuItem("... " & CubePlayerLocalization.Z0041_CLEAR_COLUMN_COLORS, Nothing, New EventHandler(AddressOf OnFormatColorClearColumns))
                    result.Tag = myMdxTableCellMember
                    mim.DropDownItems.Add(result)
                End If
                If myDrillOnRows AndAlso QueryTableResult.DoIHaveRowColors Then
                    result = New ToolStripMenuItem("... " & CubePlayerLocalization.Z0041_CLEAR_ROW_COLORS, Nothing, New EventHandler(AddressOf OnFormatColorClearRows))
                    result.Tag = myMdxTableCellMember
                    mim.DropDownItems.Add(result)
                End If

                result = New ToolStripMenuItem("... " & CubePlayerLocalization.Z0041_CLEAR_ALL_COLORS, Nothing, New EventHandler(AddressOf OnFormatColorClearAll))
                result.Tag = myMdxTableCellMember
                mim.DropDownItems.Add(result)
                mi.DropDownItems.Add(mim)
            End If

            Return mi
        End Function
        ''' <summary>
        ''' Overload for a QueryTableParserMember, the one FormatMenuesFull calls; unlike the ADOMD
        ''' overload, the parent item is also wired to OnFormatColor, so clicking the parent or its
        ''' first child both open color formatting.
        ''' </summary>
        Private Function menuColorsMenuItem(ByVal myMdxTableCellMember As QueryTableParserMember, Optional showFrozen As Boolean = True, Optional showWidth As Boolean = True, Optional showHide As Boolean = True) As ToolStripMenuItem
            Dim myDoNotGroupMeasures As String = CubePlayerLocalization.Z0046_MG_DO_NOT_GROUP_MEASURES
            Dim result, mi As ToolStripMenuItem
            mi = New ToolStripMenuItem(CubePlayerLocalization.Z0041_COLORS, Nothing, New EventHandler(AddressOf OnFormatColor))
            mi.Tag = myMdxTableCellMember

            result = New ToolStripMenuItem(CubePlayerLocalization.Z0041_COLORS, Nothing, New EventHandler(AddressOf OnFormatColor))
            result.Tag = myMdxTableCellMember
            mi.DropDownItems.Add(result)

            If QueryTableResult.DoIHaveRowColors Or QueryTableResult.DoIHaveColumnColors Then

                Dim mim As ToolStripMenuItem
                mim = New ToolStripMenuItem(String.Concat(CubePlayerLocalization.Z0041_CLEAR, " ..."))

                If myDrillOnColumns AndAlso QueryTableResult.DoIHaveColumnColors Then
                    result = New ToolStripMenuItem("... " & CubePlayerLocalization.Z0041_CLEAR_COLUMN_COLORS, Nothing, New EventHandler(AddressOf OnFormatColorClearColumns))
                    result.Tag = myMdxTableCellMember
                    mim.DropDownItems.Add(result)
                End If
                If myDrillOnRows AndAlso QueryTableResult.DoIHaveRowColors Then
                    result = New ToolStripMenuItem("... " & CubePlayerLocalization.Z0041_CLEAR_ROW_COLORS, Nothing, New EventHandler(AddressOf OnFormatColorClearRows))
                    result.Tag = myMdxTableCellMember
                    mim.DropDownItems.Add(result)
                End If

                result = New ToolStripMenuItem("... " & CubePlayerLocalization.Z0041_CLEAR_ALL_COLORS, Nothing, New EventHandler(AddressOf OnFormatColorClearAll))
                result.Tag = myMdxTableCellMember
                mim.DropDownItems.Add(result)
                mi.DropDownItems.Add(mim)
            End If

            Return mi
        End Function
        ''' <summary>
        ''' Builds the Columns submenu from three optional sections chosen by the flags. Separators
        ''' are added only between sections that are both shown: with (True, True, False) the result
        ''' is frozen, set width, reset width, with no separator. Only the hide-related items carry
        ''' the member as Tag.
        ''' </summary>
        Private Function menuColumnMenuItem(ByVal myMdxTableCellMember As QueryTableParserMember, Optional showFrozen As Boolean = True, Optional showWidth As Boolean = True, Optional showHide As Boolean = True) As ToolStripMenuItem
            Dim result, mi As ToolStripMenuItem
            Dim myTooltip As String

            result = New ToolStripMenuItem(CubePlayerLocalization.ELEMENT_COLUMNS)
            result.Tag = myMdxTableCellMember
            result.Name = "Columns"
            Dim hideColumn As ToolStripMenuItem
            Dim unhideColumn As ToolStripMenuItem


            If showFrozen Then
                mi = New ToolStripMenuItem(CubePlayerLocalization.Z0042_SET_FROZEN, Nothing, New EventHandler(AddressOf OnFrozenColumns))
                result.DropDownItems.Add(mi)
                ' The separator after the frozen entry needs both showHide and showWidth, so with
                ' showFrozen and showHide but no showWidth the frozen and hide entries sit next to
                ' each other.
                If showHide AndAlso showWidth Then
                    result.DropDownItems.Add(New ToolStripSeparator)
                End If
            End If
            If showWidth Then
                mi = New ToolStripMenuItem(CubePlayerLocalization.Z0065_SET_COLUMN_WIDTH, Nothing, New EventHandler(AddressOf OnSetColumnsWidth))
                result.DropDownItems.Add(mi)
                mi = New ToolStripMenuItem(CubePlayerLocalization.Z0065_RESET_COLUMN_WIDTH, Nothing, New EventHandler(AddressOf OnResetColumnsWidth))
                result.DropDownItems.Add(mi)
                If showHide Then
                    result.DropDownItems.Add(New ToolStripSeparator)
                End If
            End If
            If showHide Then
                hideColumn = New ToolStripMenuItem(CubePlayerLocalization.Z0060_HIDE, Nothing, New EventHandler(AddressOf OnHideColumn))
                hideColumn.Tag = myMdxTableCellMember
                hideColumn.Name = "Hide column"
                result.DropDownItems.Add(hideColumn)

                'If selection > 1 cols ==================================================================
                Dim sel As CellRange = GridQueryControl.Selection
                If sel.c1 <> sel.c2 Then
                    Dim left As Integer = GridQueryControl.Selection.c1
                    Dim right As Integer = GridQueryControl.Selection.c2
                    Dim numHiddenCols As Integer = 0
                    Dim areAllColumnsHidden As Boolean = False

                    ' The flag turns true as soon as any single column in the range is hidden.
                    ' Example: selection over columns 3 to 5 with only column 4 hidden sets it and
                    ' shows Unhide.
                    For k As Integer = left To right
                        If Not DirectCast(GridQueryControl.Cols(k), Column).Visible Then
                            numHiddenCols = numHiddenCols + 1
                            areAllColumnsHidden = True
                        End If
                    Next

                    If areAllColumnsHidden Then
                        unhideColumn = New ToolStripMenuItem(CubePlayerLocalization.Z0060_UNHIDE, Nothing, New EventHandler(AddressOf OnUnHideColumn))
                        unhideColumn.Tag = myMdxTableCellMember
                        unhideColumn.Name = "Unhide column"
                        result.DropDownItems.Add(unhideColumn)
                    End If
                End If

                ' Unhide all depends only on the result's hidden-column list, not on the current
                ' selection, and is set off by its own separator.
                If QueryTableResult.DoWeHaveHidenColsList = True Then
                    result.DropDownItems.Add(New ToolStripSeparator)
                    Dim UnHideAll As ToolStripMenuItem
                    UnHideAll = New ToolStripMenuItem(CubePlayerLocalization.Z0060_UNHIDE_ALL, Nothing, New EventHandler(AddressOf OnUnHideAllColumns))
                    UnHideAll.Tag = myMdxTableCellMember
                    UnHideAll.Name = "Unhide all"
                    result.DropDownItems.Add(UnHideAll)
                End If

            End If

            Return result

        End Function

        ''' <summary>
        ''' Returns Nothing when MiniGraph is not active, because the function value is assigned
        ''' only inside the If; callers test for Nothing. The first item's caption flips to the
        ''' group option when DoNotSortMeasuresMiniGraph is set, but both captions use
        ''' OnDoNotSortMeasures.
        ''' </summary>
        Private Function menuMiniGraphMenuItem(ByVal myMdxTableCellMember As QueryTableParserMember, Optional showFrozen As Boolean = True, Optional showWidth As Boolean = True, Optional showHide As Boolean = True) As ToolStripMenuItem
            Dim myDoNotGroupMeasures As String = CubePlayerLocalization.Z0046_MG_DO_NOT_GROUP_MEASURES
            If QueryTableResult.DoNotSortMeasuresMiniGraph Then
                myDoNotGroupMeasures = CubePlayerLocalization.Z0046_MG_GROUP_MEASURES
            End If
            If MiniGraph.Active Then
                Dim result, mi, mi2, mi3, mi4, mi5, mi6 As ToolStripMenuItem
                result = New ToolStripMenuItem(CubePlayerLocalization.Z0046_MG)

                mi = New ToolStripMenuItem(myDoNotGroupMeasures, Nothing, New EventHandler(AddressOf OnDoNotSortMeasures))
                result.DropDownItems.Add(mi)

                ' The row-merging entry appears only when the mouse column is at or beyond the
                ' first data column. Example: 2 fixed columns and a correction of 1 require
                ' mvarMouseCol of 3 or more.
                If mvarMouseCol >= QueryTableResult.FixedColumnCount + GridColumnNumberCorrection Then
                    result.DropDownItems.Add(New ToolStripSeparator)
                    mi2 = New ToolStripMenuItem(CubePlayerLocalization.Z0094_MG_ROWS_COLUMN_TO_MERGE, Nothing, New EventHandler(AddressOf OnMiniGraph_SetRowMergingColumn))
                    result.DropDownItems.Add(mi2)
                End If
                result.DropDownItems.Add(New ToolStripSeparator)
                mi4 = New ToolStripMenuItem(CubePlayerLocalization.Z0051_MENU_SINGLE_MG_CONFIG, Nothing, New EventHandler(AddressOf OnSingleMGconfig))
                result.DropDownItems.Add(mi4)
                ' The clear entries exist only when RenderAdditionalCfg holds at least one
                ' per-graph configuration.
                If RenderAdditionalCfg.Count > 0 Then
                    result.DropDownItems.Add(New ToolStripSeparator)
                    mi3 = New ToolStripMenuItem(CubePlayerLocalization.Z0051_MENU_SINGLE_MG_CONFIG_CLEAR_SELECTED, ImageList16.Images(28), New EventHandler(AddressOf OnSingleMGconfigClearSelected))
                    result.DropDownItems.Add(mi3)
                    mi6 = New ToolStripMenuItem(CubePlayerLocalization.Z0051_MENU_SINGLE_MG_CONFIG_CLEAR_ALL, ImageList16.Images(36), New EventHandler(AddressOf OnSingleMGconfigClearAll))
                    result.DropDownItems.Add(mi6)
                End If
                menuMiniGraphMenuItem = result
            End If
        End Function

        ''' <summary>
        ''' Fills PopupMenu with a separator and a Format submenu, so PopupMenu must already exist
        ''' and normally already holds the earlier items. Nothing is added in table view. CC chooses
        ''' the branch: "DIMENSIONS" builds the header menu; any other value builds the measure menu
        ''' when the mini graph is inactive or CC is "MEASURES"; otherwise no menu is added.
        ''' </summary>
        Private Sub FormatMenuesFull(ByVal myMdxTableCellMember As QueryTableParserMember, ByVal CC As String)
            If QueryTableResult.ResultsMode <> GridResultsModeEnum.TableView Then
                Dim changeNode, selecColMenuItem, hidFullMemberMenuItem, mimen, mimen2, mimen3, miMerge, miColorsMenuItem, mimen4, mimen5, sortMenuItem As ToolStripMenuItem
                Dim myTooltip As String
                Dim myHoverinfo As String = ""
                Dim myDoNotGroupMeasures As String
                Dim barsMenuItem As ToolStripMenuItem
                ' The clicked member is stored for later handlers even when neither branch below
                ' ends up adding a menu.
                menuFullMember = myMdxTableCellMember

                myTooltip = CC
                myDoNotGroupMeasures = CubePlayerLocalization.Z0046_MG_DO_NOT_GROUP_MEASURES

                If myTooltip = "DIMENSIONS" Then
                    PopupMenu.Items.Add(New ToolStripSeparator)
                    mimen = New ToolStripMenuItem(CubePlayerLocalization.Z0041_FORMAT)
                    ' With the mini graph active, the dimension menu holds only the mini graph
                    ' section, and only when the version check below passes.
                    If MiniGraph.Active = False Then
                        changeNode = menuHierarchyChangeCaptionItem(myMdxTableCellMember)
                        If changeNode IsNot Nothing Then
                            mimen.DropDownItems.Add(changeNode)
                        End If
                        ' Only the caption follows bMergeRows; both captions are wired to the same
                        ' OnUnmergeRowheaders handler.
                        If QueryTableResult.bMergeRows Then
                            miMerge = New ToolStripMenuItem(CubePlayerLocalization.Z0041_UNMERGE_CELLS, Nothing, New EventHandler(AddressOf OnUnmergeRowheaders))
                        Else
                            miMerge = New ToolStripMenuItem(CubePlayerLocalization.Z0041_MERGE_CELLS, Nothing, New EventHandler(AddressOf OnUnmergeRowheaders))
                        End If
                        mimen.DropDownItems.Add(miMerge)


                        ' This tests the class's ResultsMode, a different member from the
                        ' QueryTableResult.ResultsMode checked at the top of the method.
                        If ResultsMode <> GridResultsModeEnum.TableView Then
                            mimen.DropDownItems.Add(New ToolStripSeparator)
                            If QueryTableResult.bDoWeHaveBars Then
                                barsMenuItem = New ToolStripMenuItem(CubePlayerLocalization.Z0042_REMOVE_BARS, Nothing, New EventHandler(AddressOf OnDrawBars))
                            Else
                                barsMenuItem = New ToolStripMenuItem(CubePlayerLocalization.Z0042_SHOW_BARS, Nothing, New EventHandler(AddressOf OnDrawBars))
                            End If
                            mimen.DropDownItems.Add(barsMenuItem)
                        End If


                        ' The dimension menu gets the Columns submenu without its hide section.
                        selecColMenuItem = menuColumnMenuItem(myMdxTableCellMember, True, True, False)
                        mimen.DropDownItems.Add(New ToolStripSeparator)
                        mimen.DropDownItems.Add(selecColMenuItem)

                    End If
                    ' The separator is added before it is known whether menuMiniGraphMenuItem
                    ' returns Nothing, so with the mini graph inactive the menu ends in a bare
                    ' separator.
                    If CPVersionSet > "2.6" Then
                        mimen.DropDownItems.Add(New ToolStripSeparator)
                        mimen4 = menuMiniGraphMenuItem(myMdxTableCellMember)
                        If mimen4 IsNot Nothing Then
                            mimen.DropDownItems.Add(mimen4)
                        End If
                    End If
                    PopupMenu.Items.Add(mimen)
                ElseIf MiniGraph.Active = False OrElse (MiniGraph.Active = True AndAlso myTooltip = "MEASURES") Then

                    PopupMenu.Items.Add(New ToolStripSeparator)
                    mimen = New ToolStripMenuItem(CubePlayerLocalization.Z0041_FORMAT)

                    ' A cell marked "NOMEASURE" gets no measure-format entry; otherwise the entry
                    ' carries the member so OnFormat knows which measure to format.
                    If myTooltip <> "NOMEASURE" Then
                        mimen2 = New ToolStripMenuItem(CubePlayerLocalization.Z0041_MEASURE_FORMAT, Nothing, New EventHandler(AddressOf OnFormat))
                        mimen2.Tag = myMdxTableCellMember
                        mimen.DropDownItems.Add(mimen2)
                    End If

                    If MiniGraph.Active = False Then
                        If QueryTableResult.bMergeRows Then
                            miMerge = New ToolStripMenuItem(CubePlayerLocalization.Z0041_UNMERGE_CELLS, Nothing, New EventHandler(AddressOf OnUnmergeRowheaders))
                        Else
                            miMerge = New ToolStripMenuItem(CubePlayerLocalization.Z0041_MERGE_CELLS, Nothing, New EventHandler(AddressOf OnUnmergeRowheaders))
                        End If
                        mimen.DropDownItems.Add(miMerge)

                        ' Row and column coloring is not offered while drilling on cells.
                        If Not myDrillOnCells Then
                            mimen.DropDownItems.Add(New ToolStripSeparator)
                            miColorsMenuItem = menuColorsMenuItem(myMdxTableCellMember)
                            mimen.DropDownItems.Add(miColorsMenuItem)
                        End If


                        If ResultsMode <> GridResultsModeEnum.TableView Then
                            mimen.DropDownItems.Add(New ToolStripSeparator)
                            If QueryTableResult.bDoWeHaveBars Then
                                barsMenuItem = New ToolStripMenuItem(CubePlayerLocalization.Z0042_REMOVE_BARS, Nothing, New EventHandler(AddressOf OnDrawBars))
                            Else
                                barsMenuItem = New ToolStripMenuItem(CubePlayerLocalization.Z0042_SHOW_BARS, Nothing, New EventHandler(AddressOf OnDrawBars))
                            End If
                            mimen.DropDownItems.Add(barsMenuItem)

                            ' The caption offers the opposite of the current
                            ' bColorizeRowsColsFirst setting; both captions call
                            ' OnColorizeRowsColsFirst_Order.
                            If QueryTableResult.bColorizeRowsColsFirst Then
                                barsMenuItem = New ToolStripMenuItem(CubePlayerLocalization.Z0097_ROW_COL_COLORS_LAST, Nothing, New EventHandler(AddressOf OnColorizeRowsColsFirst_Order))
                            Else
                                barsMenuItem = New ToolStripMenuItem(CubePlayerLocalization.Z0097_ROW_COL_COLORS_FIRST, Nothing, New EventHandler(AddressOf OnColorizeRowsColsFirst_Order))
                            End If
                            mimen.DropDownItems.Add(barsMenuItem)
                        End If


                    End If

                    If CPVersionSet > "2.6" Then
                        mimen.DropDownItems.Add(New ToolStripSeparator)
                        mimen4 = menuMiniGraphMenuItem(myMdxTableCellMember)
                        If mimen4 IsNot Nothing Then
                            mimen.DropDownItems.Add(mimen4)
                        End If
                    End If

                    ' Unlike the dimension branch, this Columns submenu includes the hide section
                    ' and is added whether or not the mini graph is active.
                    selecColMenuItem = menuColumnMenuItem(myMdxTableCellMember, True, True, True)

                    mimen.DropDownItems.Add(New ToolStripSeparator)
                    mimen.DropDownItems.Add(selecColMenuItem)
                    mimen.DropDownItems.Add(New ToolStripSeparator)
                    ' Notes is a submenu holding one edit entry that calls OnNotes.
                    mimen5 = New ToolStripMenuItem(CubePlayerLocalization.Z0048_NOTES)
                    mimen.DropDownItems.Add(mimen5)
                    mimen3 = New ToolStripMenuItem(CubePlayerLocalization.Z0048_NOTES_EDIT, Nothing, New EventHandler(AddressOf OnNotes))
                    mimen5.DropDownItems.Add(mimen3)
                    PopupMenu.Items.Add(mimen)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Click handler for a subtotal Count entry. The guards require the sender to be exactly a
        ''' ToolStripMenuItem (GetType compares exact types, so subclasses are rejected) and its Tag
        ''' to be a String.
        ''' </summary>
        Private Sub OnMenuSubTotalsCount(ByVal sender As Object, ByVal e As EventArgs)
            If sender Is Nothing Then
                Return
            End If

            If sender.GetType IsNot GetType(ToolStripMenuItem) Then
                Return
            End If

            Dim mi As ToolStripMenuItem
            mi = sender
            If mi Is Nothing Then
                Return
            End If
            If mi.Tag Is Nothing Then
                Return
            End If
            If mi.Tag.GetType IsNot GetType(String) Then
                Return
            End If
            Dim TagValue As String = CType(mi.Tag, String)

            ' The whole "||||" string is the delimiter: a Tag "Sales||||x" gives {"Sales", "x"},
            ' and only the first part is used; a Tag without the delimiter gives one part and
            ' returns.
            Dim mySplit As String() = Split(TagValue, "||||")
            If mySplit.Length = 2 Then

            Else
                Return
            End If

            ' The column name from the Tag is the entry's key and "name|€|€|Count" its value. An
            ' existing key is removed and re-added, which keeps the count unchanged; a new key
            ' raises the count by one.
            Try
                QueryTableResult.DoIHaveSubtotalsColumnsType = True
                If QueryTableResult.SubTotalsColTypes.Contains(mySplit(0)) Then
                    QueryTableResult.SubTotalsColTypes.Remove(mySplit(0))
                    QueryTableResult.SubTotalsColTypes.Add(String.Concat(mySplit(0), "|€|€|Count"), mySplit(0))
                Else
                    QueryTableResult.SubTotalsColTypes.Add(String.Concat(mySplit(0), "|€|€|Count"), mySplit(0))
                    QueryTableResult.SubtotalsColumnsTypeNumber = QueryTableResult.SubtotalsColumnsTypeNumber + 1
                End If
            Catch ex As Exception
                ' On any failure the flag and count are reset to zero, while entries already in
                ' SubTotalsColTypes are left in place.
                QueryTableResult.DoIHaveSubtotalsColumnsType = False
                QueryTableResult.SubtotalsColumnsTypeNumber = 0
            End Try
            ' The flag and count are saved to the style store before the joined type list, so all
            ' three values describe the same state.
            IQueryTableStyle.SetValue("bDoIHaveSubtotalsColumnsType", QueryTableResult.DoIHaveSubtotalsColumnsType)
            IQueryTableStyle.SetValue("iSubtotalsColumnsTypeNumber", QueryTableResult.SubtotalsColumnsTypeNumber)

            ' Joins the first SubtotalsColumnsTypeNumber entries, read by 1-based position, with
            ' "|_|_|" and cuts the trailing five-character separator. Example: two entries give
            ' "A|€|€|Count|_|_|B|€|€|Count"; a count of zero saves an empty string.
            Dim MySTRstart As String
            If QueryTableResult.SubtotalsColumnsTypeNumber > 0 Then
                MySTRstart = ""
                For iK As Integer = 1 To QueryTableResult.SubtotalsColumnsTypeNumber
                    MySTRstart = String.Concat(MySTRstart, QueryTableResult.SubTotalsColTypes(iK), "|_|_|")
                Next
                MySTRstart = MySTRstart.Substring(0, MySTRstart.Length - 5)
            Else
                MySTRstart = ""
            End If
            IQueryTableStyle.SetValue("sSubTotalsColTypes", MySTRstart)

            ' Clearing subtotals and removing column 0 run between BeginUpdate and EndUpdate so
            ' the grid repaints only once; column 0 is removed only outside the standard report
            ' view.
            GridQueryControl.BeginUpdate()
            GridQueryControl.Subtotal(AggregateEnum.Clear)

            If mvarDisplayMode <> DisplayModeEnum.StandardReportView Then
                GridQueryControl.Cols.Remove(0)
            End If

            GridQueryControl.EndUpdate()

            ' Switches the result to table view and re-renders it with subtotals from the saved
            ' settings, then reapplies the fixed column widths to the rebuilt columns.
            QueryTableResult.SetTableViewQTR(GridResultsModeEnum.TableView.ToString)
            mvarQueryTableResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)

            SetTableExtendedTableProperties_SetFixColumnWidth(True)
        End Sub

#End Region

    End Class
End Namespace
