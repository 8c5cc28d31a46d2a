' Builds the pop-up menu shown on mouse-up over a cell of the graph's result table, and applies
' the feature restrictions that depend on the product edition and on designer mode. OnFastMouseUp
' maps the clicked row to a real grid row and asks QueryTableResult for the cube members behind
' the cell. It then fills the filter, isolate, push-to-filter and drill submenus from those
' members and attaches each filled submenu to PopupMenu. Only after that does it call the
' restriction methods, so they act on the finished menu. All of them share the class's menu fields
' and the capability flags on QueryTableResult.
Imports C1.Win
Imports C1.Win.C1Chart
Imports System.Windows.Forms
Imports System.Drawing
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants
Imports GarroTix.WinForms.GridEventHandlers.C1GridEventHandler
Imports GarroTix.WinForms.GridEventHandlers
Imports GarroTix.WinForms.Common
Imports GarroTix.Common.Expressions
Imports GarroTix.WinForms
Imports GarroTix.Common.Tooltips
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CubePlayerResultsTableSource
Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.C1Preview
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerResultsGraph2DSource
    Inherits CubePlayerGraph2DSource

#Region "Members"

#End Region

#Region "Properties Section"

#End Region

#Region "Public Classes"
#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Rebuilds PopupMenu for the cell at MyRow/MyColumn. Each member-specific item carries its
    ''' Member in Tag, so the shared click handlers know which member was chosen. The drill headers
    ''' and "more options" items carry the whole member collection instead. The method returns
    ''' early, leaving the menus untouched, when the table source, its grid query control or the
    ''' member list is missing or empty.
    ''' </summary>
    Protected Sub OnFastMouseUp(ByRef MyGraphControl As C1.Win.C1Chart.C1Chart, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByVal e As System.Windows.Forms.MouseEventArgs)
        If QueryTableSource Is Nothing Then Exit Sub
        If QueryTableSource.GridQueryControl Is Nothing Then Exit Sub
        Dim CurrRow As Integer
        Dim VisMyRow As Integer
        ' VisMyRow counts visible data rows. It starts one below FixedRowCount so that the first
        ' visible data row brings it up to FixedRowCount.
        VisMyRow = 0 + QueryTableResult.FixedRowCount - 1
        Dim dTreeMenu As QueryAdomdCellMembers = Nothing
        ' On a filtered grid, MyRow is a position among visible rows and must become a real grid
        ' row index. Example: FixedRowCount=1 and MyRow=2, with row 1 hidden and rows 2 and 3
        ' visible. VisMyRow goes 0, then 1 at row 2, then 2 at row 3, so MyRow becomes 3. If no
        ' visible row matches, MyRow stays as it was.
        If QueryTableResult.IsGridFiltered Then
            For CurrRow = QueryTableResult.FixedRowCount To QueryTableResult.RowCount + QueryTableResult.FixedRowCount - 1
                If Grid.Rows(CurrRow).Visible Then
                    VisMyRow = VisMyRow + 1
                    If MyRow = VisMyRow Then
                        MyRow = CurrRow
                        Exit For
                    End If

                End If
            Next
        End If
        ' The member collection returned here drives every submenu built below and is also stored
        ' in the drill headers' Tag.
        dTreeMenu = QueryTableResult.GetFastDrillDownElements(QueryTableSource.GridQueryControl, MyRow, MyColumn, Nothing)
        If dTreeMenu Is Nothing Then Exit Sub
        If dTreeMenu.Count <= 0 Then Exit Sub
        ' Called before any item is added, because every step below only appends to the submenus
        ' and to PopupMenu.
        ClearAllMenues()
        ' The culture is set only on the first call and then handed to the localization resources.
        ' The MENU_* captions used below are therefore read in that culture.
        If mvarCulture Is Nothing Then
            mvarCulture = System.Globalization.CultureInfo.CurrentCulture
            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
            My.Resources.CubePlayerLocalization.Culture = mvarCulture
        End If
        Dim MyMember As Member
        ' The push-to-filter icon depends on the dashboard and DA-mode flags both being set;
        ' otherwise the default icon is used.
        If QueryTableResult.IsItDashboard And QueryTableResult.IsItDAmode Then
            menuPushToFilter.Image = ImageList16.Images.Item(206)
        Else
            menuPushToFilter.Image = ImageList16.Images.Item(11)
        End If
        Dim item1 As ToolStripMenuItem
        ' Each member gets one entry in each of push-to-filter, filter and isolate, always in the
        ' same order. The filter and isolate loops below rely on that by pairing entries by index.
        For Each MyMember In dTreeMenu
            item1 = New System.Windows.Forms.ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images.Item(33), AddressOf OnMenuPushToFilter)
            item1.Tag = MyMember
            menuPushToFilter.DropDownItems.Add(item1)
            item1 = New System.Windows.Forms.ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images.Item(33), AddressOf OnFilterFastMember)
            item1.Tag = MyMember
            menuFilter.DropDownItems.Add(item1)

            item1 = New System.Windows.Forms.ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images.Item(33), AddressOf OnIsolateFastMember)
            item1.Tag = MyMember
            menuIsolate.DropDownItems.Add(item1)
            ' Drill-down entries are offered only for members that have children. The level entry
            ' is captioned with the parent level's caption and uses an icon chosen by LevelDepth.
            If MyMember.ChildCount > 0 Then
                Dim tempitem As ToolStripMenuItem

                tempitem = New System.Windows.Forms.ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images.Item(69), AddressOf DrillDownSetMenuClicked)
                tempitem.Tag = MyMember
                menuDrillDownSet.DropDownItems.Add(tempitem)
                PrepareSetDescendantLevels(MyMember, tempitem)


                tempitem = New System.Windows.Forms.ToolStripMenuItem(QueryTableResult.mvarSelectedCube.GetParentLevelCaption(MyMember), ImageList16Olap.Images.Item(GarroTix.Controls.MSOlap80.AdomdControlBase.IconHelper.GetLevelIconIndex(MyMember.LevelDepth)), AddressOf DrillDownLevelMenuClicked)
                tempitem.Tag = MyMember
                menuDrillDownLevel.DropDownItems.Add(tempitem)


                tempitem = New System.Windows.Forms.ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images.Item(33), AddressOf DrillDownMemberMenuClicked)
                tempitem.Tag = MyMember
                menuDrillDownMember.DropDownItems.Add(tempitem)
                PrepareDescendantLevels(MyMember, tempitem)

            End If

            ' Drill-up needs a member below the top level (LevelDepth > 0).
            If MyMember.LevelDepth > 0 Then
                Dim tempitem As ToolStripMenuItem


                tempitem = New System.Windows.Forms.ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images.Item(69), AddressOf DrillUpSetMenuClicked)
                tempitem.Tag = MyMember
                menuDrillUpSet.DropDownItems.Add(tempitem)

                ' The member drill-up entry is skipped when the parent name derived from the
                ' member's unique name equals the unique name the cube returns as the member's
                ' parent hierarchy.
                If Not CommonRoutines.GetParentMemberUniqueName(MyMember.UniqueName) = QueryTableResult.mvarSelectedCube.GetParentHeirarchyUniqueName(MyMember) Then
                    tempitem = New System.Windows.Forms.ToolStripMenuItem(MyMember.Caption, ImageList16Olap.Images.Item(33), AddressOf DrillUpMemberMenuClicked)
                    tempitem.Tag = MyMember
                    menuDrillUpMember.DropDownItems.Add(tempitem)
                End If

            End If
        Next
        ' Adds one "more options" entry per member after a separator. The loop runs over the
        ' isolate count, which has no separator yet and so equals the member count. Index i
        ' therefore points at matching filter and isolate entries. If an exception occurs, it is
        ' discarded and menuFilter is not attached to PopupMenu.
        If menuFilter.DropDownItems.Count > 0 Then
            Try

                menuFilter.DropDownItems.Add(New ToolStripSeparator)
                Dim i As Integer
                For i = 0 To menuIsolate.DropDownItems.Count - 1
                    If Not menuFilter.DropDownItems.Item(i).GetType.Equals(GetType(ToolStripSeparator)) Then
                        Dim tempitem As ToolStripMenuItem

                        tempitem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS & " - " & DirectCast(menuIsolate.DropDownItems.Item(i).Tag, Member).Caption, Nothing, AddressOf OnFilterMemberMoreOptions)
                        tempitem.Tag = DirectCast(menuFilter.DropDownItems.Item(i).Tag, Member)
                        menuFilter.DropDownItems.Add(tempitem)
                    End If

                Next
                PopupMenu.Items.Add(New ToolStripSeparator)
                PopupMenu.Items.Add(menuFilter)
            Catch ex1 As Exception
            End Try
        End If

        ' Here the separator is added before the loop, so the count includes it. VB evaluates the
        ' For bound once, so entries appended inside the loop are not revisited. Example: two
        ' members give [A, B, separator], i runs 0 to 2, the separator is skipped, and two "more
        ' options" entries are appended, five items in all.
        If menuIsolate.DropDownItems.Count > 0 Then
            Try

                menuIsolate.DropDownItems.Add(New ToolStripSeparator)
                Dim i As Integer
                For i = 0 To menuIsolate.DropDownItems.Count - 1
                    If Not menuIsolate.DropDownItems.Item(i).GetType.Equals(GetType(ToolStripSeparator)) Then
                        Dim tempitem As ToolStripMenuItem

                        tempitem = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.MENU_FILTER_MORE_OPTIONS & " - " & DirectCast(menuIsolate.DropDownItems.Item(i).Tag, Member).Caption, Nothing, AddressOf OnIsolateMemberMoreOptions)
                        tempitem.Tag = DirectCast(menuIsolate.DropDownItems.Item(i).Tag, Member)
                        menuIsolate.DropDownItems.Add(tempitem)
                    End If
                Next
                PopupMenu.Items.Add(menuIsolate)
            Catch ex1 As Exception
            End Try
        End If
        ' Push-to-filter is attached, after its own separator, only if at least one member was
        ' added.
        If menuPushToFilter.DropDownItems.Count > 0 Then
            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(menuPushToFilter)
        End If

        ' The drill-down header is shown if any of the member, level or set submenus received
        ' entries. Its Tag carries the full member collection.
        If Not menuDrillDownMember.DropDownItems.Count <= 0 Or Not menuDrillDownLevel.DropDownItems.Count <= 0 Or Not menuDrillDownSet.DropDownItems.Count <= 0 Then
            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(menuDrillDownCell)
            menuDrillDownCell.Tag = dTreeMenu

        End If
        ' Each drill submenu is attached only when non-empty. A separator and a "more options"
        ' entry are added only when it holds two or more entries, so a single-member menu stays
        ' bare.
        If menuDrillDownSet.DropDownItems.Count > 0 Then
            PopupMenu.Items.Add(menuDrillDownSet)
            If menuDrillDownSet.DropDownItems.Count >= 2 Then
                menuDrillDownSet.DropDownItems.Add(New ToolStripSeparator)
                With menuDrillDownSet.DropDownItems.Add(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownSetMoreOptions)
                    .Tag = dTreeMenu
                End With
            End If

        End If
        If menuDrillDownLevel.DropDownItems.Count > 0 Then
            PopupMenu.Items.Add(menuDrillDownLevel)
            If menuDrillDownLevel.DropDownItems.Count >= 2 Then
                menuDrillDownLevel.DropDownItems.Add(New ToolStripSeparator)
                With menuDrillDownLevel.DropDownItems.Add(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownLevelMoreOptions)
                    .Tag = dTreeMenu
                End With
            End If

        End If
        ' The extended level and member submenus follow the same attach rule. This method adds no
        ' member entries to them itself; it only reacts to what they already contain.
        If menuDrillDownLevelExtended.DropDownItems.Count > 0 Then
            PopupMenu.Items.Add(menuDrillDownLevelExtended)
            If menuDrillDownLevelExtended.DropDownItems.Count >= 2 Then
                menuDrillDownLevelExtended.DropDownItems.Add(New ToolStripSeparator)

                With menuDrillDownLevelExtended.DropDownItems.Add(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownLevelExtendedMoreOptions)
                    .Tag = dTreeMenu
                End With
            End If

        End If
        If menuDrillDownMember.DropDownItems.Count > 0 Then
            PopupMenu.Items.Add(menuDrillDownMember)
            If menuDrillDownMember.DropDownItems.Count >= 2 Then
                menuDrillDownMember.DropDownItems.Add(New ToolStripSeparator)
                With menuDrillDownMember.DropDownItems.Add(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownMemberMoreOptions)
                    .Tag = dTreeMenu
                End With
            End If

        End If
        If menuDrillDownMemberExtended.DropDownItems.Count > 0 Then
            PopupMenu.Items.Add(menuDrillDownMemberExtended)
            If menuDrillDownMemberExtended.DropDownItems.Count >= 2 Then
                menuDrillDownMemberExtended.DropDownItems.Add(New ToolStripSeparator)
                With menuDrillDownMemberExtended.DropDownItems.Add(My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MORE_OPTIONS, Nothing, AddressOf DrillDownMemberExtendedMoreOptions)
                    .Tag = dTreeMenu
                End With
            End If

        End If
        ' The drill-up header appears when either drill-up submenu has entries, mirroring the
        ' drill-down header above.
        If Not menuDrillUpSet.DropDownItems.Count <= 0 Or Not menuDrillUpMember.DropDownItems.Count <= 0 Then
            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(menuDrillUpCell)
            menuDrillUpCell.Tag = dTreeMenu
        End If
        If menuDrillUpSet.DropDownItems.Count > 0 Then
            PopupMenu.Items.Add(menuDrillUpSet)
            If menuDrillUpSet.DropDownItems.Count >= 2 Then
                menuDrillUpSet.DropDownItems.Add(New ToolStripSeparator)
                With menuDrillUpSet.DropDownItems.Add(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, AddressOf DrillUpSetMoreOptions)
                    .Tag = dTreeMenu
                End With
            End If

        End If
        If menuDrillUpMember.DropDownItems.Count > 0 Then
            PopupMenu.Items.Add(menuDrillUpMember)
            If menuDrillUpMember.DropDownItems.Count >= 2 Then
                menuDrillUpMember.DropDownItems.Add(New ToolStripSeparator)
                With menuDrillUpMember.DropDownItems.Add(My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MORE_OPTIONS, Nothing, AddressOf DrillUpMemberMoreOptions)
                    .Tag = dTreeMenu
                End With
            End If

        End If
        ' The order matters: designer restrictions run after edition restrictions and override
        ' them. For example, edition "SE" disables menuFilter, but in designer mode it is then
        ' re-enabled. SetTableMDXRestrictions runs last.
        SetGraphEditionRestrictions()
        SetDesignerTableOperationRestrictions()
        SetTableMDXRestrictions()
    End Sub


#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Applies only in designer mode. It clears four QueryTableResult capability flags and adjusts
    ''' menu state. The extended drill-down menus and the drill-up header are both disabled and
    ''' hidden, while the filter menu is explicitly enabled.
    ''' </summary>
    Private Sub SetDesignerTableOperationRestrictions()

        If CubePlayerResultsTableSource.IsItDesigner Then
            QueryTableResult.bAddDimension_QTR = False
            QueryTableResult.bFilter_QTR = False
            QueryTableResult.bOrganizeMembers_QTR = False
            QueryTableResult.bAddRemoveMembers_QTR = False

            ' Every menu field is null-checked, so this method can run before all menus exist.
            If Not menuFilter Is Nothing Then menuFilter.Enabled = True
            If Not menuAddFilter Is Nothing Then menuAddFilter.Enabled = False
            If Not menuRemoveFilter Is Nothing Then menuRemoveFilter.Enabled = False
            If Not menuDrillDownLevelExtended Is Nothing Then
                menuDrillDownLevelExtended.Enabled = False
                menuDrillDownLevelExtended.Visible = False
            End If
            If Not menuDrillDownMemberExtended Is Nothing Then
                menuDrillDownMemberExtended.Enabled = False
                menuDrillDownMemberExtended.Visible = False
            End If
            If Not menuDrillUpCell Is Nothing Then
                menuDrillUpCell.Enabled = False
                menuDrillUpCell.Visible = False
            End If

        End If

    End Sub
    ''' <summary>
    ''' Sets menu availability from the edition code. "EE" returns without touching any menu, so
    ''' menus keep their current state. Any code other than EE, PE, SE or DE also leaves every menu
    ''' unchanged.
    ''' </summary>
    Private Sub SetGraphEditionRestrictions()
        If CubePlayerResultsTableSource.CPEdition1 = "EE" Then
            Exit Sub

        ElseIf CubePlayerResultsTableSource.CPEdition1 = "PE" Then
            ' PE enables nearly every operation but disables add/remove members, and it does not
            ' touch menuFilter.
            If Not menuIsolate Is Nothing Then menuIsolate.Enabled = True

            If Not menuAddDimension Is Nothing Then menuAddDimension.Enabled = True
            If Not menuAddRemoveMembers Is Nothing Then menuAddRemoveMembers.Enabled = False
            If Not menuCreateMeasure Is Nothing Then menuCreateMeasure.Enabled = True
            If Not menuOrganizeMembers Is Nothing Then menuOrganizeMembers.Enabled = True
            If Not menuCopySpecial Is Nothing Then menuCopySpecial.Enabled = True
            ' Add Rights
            If Not menuDrillDownCell Is Nothing Then menuDrillDownCell.Enabled = True
            If Not menuDrillDownSet Is Nothing Then menuDrillDownSet.Enabled = True
            If Not menuDrillDownLevel Is Nothing Then menuDrillDownLevel.Enabled = True

            If Not menuDrillDownLevelExtended Is Nothing Then menuDrillDownLevelExtended.Enabled = True
            If Not menuDrillDownMember Is Nothing Then menuDrillDownMember.Enabled = True
            If Not menuDrillDownMemberExtended Is Nothing Then menuDrillDownMemberExtended.Enabled = True
            If Not menuInternalDrillDownLevel Is Nothing Then menuInternalDrillDownLevel.Enabled = True
            If Not menuInternalDrillDownMember Is Nothing Then menuInternalDrillDownMember.Enabled = True
            If Not menuInternalDrillDownSet Is Nothing Then menuInternalDrillDownSet.Enabled = True
            If Not menuInternalDrillUpMember Is Nothing Then menuInternalDrillUpMember.Enabled = True
            If Not menuInternalDrillUpSet Is Nothing Then menuInternalDrillUpSet.Enabled = True
            If Not menuDrillUpCell Is Nothing Then menuDrillUpCell.Enabled = True
            If Not menuDrillUpSet Is Nothing Then menuDrillUpSet.Enabled = True
            If Not menuDrillUpMember Is Nothing Then menuDrillUpMember.Enabled = True
            If Not menuDrillThrough Is Nothing Then menuDrillThrough.Enabled = True
            If Not menuTableFilters Is Nothing Then menuTableFilters.Enabled = True
        ElseIf CubePlayerResultsTableSource.CPEdition1 = "SE" Then
            ' SE and DE apply identical menu settings. Editing operations, drill-through and table
            ' filters are disabled, while every drill-down and drill-up menu stays enabled.
            If Not menuIsolate Is Nothing Then menuIsolate.Enabled = False

            If Not menuAddDimension Is Nothing Then menuAddDimension.Enabled = False
            If Not menuFilter Is Nothing Then menuFilter.Enabled = False
            If Not menuAddRemoveMembers Is Nothing Then menuAddRemoveMembers.Enabled = False
            If Not menuCreateMeasure Is Nothing Then menuCreateMeasure.Enabled = False
            If Not menuOrganizeMembers Is Nothing Then menuOrganizeMembers.Enabled = False
            If Not menuCopySpecial Is Nothing Then menuCopySpecial.Enabled = False
            ' Add Rights
            If Not menuDrillDownCell Is Nothing Then menuDrillDownCell.Enabled = True
            If Not menuDrillDownSet Is Nothing Then menuDrillDownSet.Enabled = True
            If Not menuDrillDownLevel Is Nothing Then menuDrillDownLevel.Enabled = True

            If Not menuDrillDownLevelExtended Is Nothing Then menuDrillDownLevelExtended.Enabled = True
            If Not menuDrillDownMember Is Nothing Then menuDrillDownMember.Enabled = True
            If Not menuDrillDownMemberExtended Is Nothing Then menuDrillDownMemberExtended.Enabled = True
            If Not menuInternalDrillDownLevel Is Nothing Then menuInternalDrillDownLevel.Enabled = True
            If Not menuInternalDrillDownMember Is Nothing Then menuInternalDrillDownMember.Enabled = True
            If Not menuInternalDrillDownSet Is Nothing Then menuInternalDrillDownSet.Enabled = True
            If Not menuInternalDrillUpMember Is Nothing Then menuInternalDrillUpMember.Enabled = True
            If Not menuInternalDrillUpSet Is Nothing Then menuInternalDrillUpSet.Enabled = True
            If Not menuDrillUpCell Is Nothing Then menuDrillUpCell.Enabled = True
            If Not menuDrillUpSet Is Nothing Then menuDrillUpSet.Enabled = True
            If Not menuDrillUpMember Is Nothing Then menuDrillUpMember.Enabled = True
            If Not menuDrillThrough Is Nothing Then menuDrillThrough.Enabled = False
            If Not menuTableFilters Is Nothing Then menuTableFilters.Enabled = False
        ElseIf CubePlayerResultsTableSource.CPEdition1 = "DE" Then
            ' Same menu settings as SE; the two editions differ only in DefaultEditionSetup's
            ' drill-through flag.
            If Not menuIsolate Is Nothing Then menuIsolate.Enabled = False

            If Not menuAddDimension Is Nothing Then menuAddDimension.Enabled = False
            If Not menuFilter Is Nothing Then menuFilter.Enabled = False
            If Not menuAddRemoveMembers Is Nothing Then menuAddRemoveMembers.Enabled = False
            If Not menuCreateMeasure Is Nothing Then menuCreateMeasure.Enabled = False
            If Not menuOrganizeMembers Is Nothing Then menuOrganizeMembers.Enabled = False
            If Not menuCopySpecial Is Nothing Then menuCopySpecial.Enabled = False
            ' Add Rights
            If Not menuDrillDownCell Is Nothing Then menuDrillDownCell.Enabled = True
            If Not menuDrillDownSet Is Nothing Then menuDrillDownSet.Enabled = True
            If Not menuDrillDownLevel Is Nothing Then menuDrillDownLevel.Enabled = True

            If Not menuDrillDownLevelExtended Is Nothing Then menuDrillDownLevelExtended.Enabled = True
            If Not menuDrillDownMember Is Nothing Then menuDrillDownMember.Enabled = True
            If Not menuDrillDownMemberExtended Is Nothing Then menuDrillDownMemberExtended.Enabled = True

            If Not menuInternalDrillDownLevel Is Nothing Then menuInternalDrillDownLevel.Enabled = True
            If Not menuInternalDrillDownMember Is Nothing Then menuInternalDrillDownMember.Enabled = True
            If Not menuInternalDrillDownSet Is Nothing Then menuInternalDrillDownSet.Enabled = True
            If Not menuInternalDrillUpMember Is Nothing Then menuInternalDrillUpMember.Enabled = True
            If Not menuInternalDrillUpSet Is Nothing Then menuInternalDrillUpSet.Enabled = True
            If Not menuDrillUpCell Is Nothing Then menuDrillUpCell.Enabled = True
            If Not menuDrillUpSet Is Nothing Then menuDrillUpSet.Enabled = True
            If Not menuDrillUpMember Is Nothing Then menuDrillUpMember.Enabled = True
            If Not menuDrillThrough Is Nothing Then menuDrillThrough.Enabled = False
            If Not menuTableFilters Is Nothing Then menuTableFilters.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Sets QueryTableResult capability flags by edition rather than menu state. EE returns at
    ''' once, PE changes nothing, and SE and DE clear the same set of flags.
    ''' </summary>
    Private Sub DefaultEditionSetup()
        If CubePlayerResultsTableSource.CPEdition1 = "EE" Then
            Exit Sub

        ElseIf CubePlayerResultsTableSource.CPEdition1 = "PE" Then


        ElseIf CubePlayerResultsTableSource.CPEdition1 = "SE" Then
            QueryTableResult.bAddDimension_QTR = False
            QueryTableResult.bRemoveDimension_QTR = False
            QueryTableResult.bRemove_QTR = False
            QueryTableResult.bIsolate_QTR = False
            QueryTableResult.bFilter_QTR = False
            QueryTableResult.bPushToFilter_QTR = False
            QueryTableResult.bMoveToAxis_QTR = False
            QueryTableResult.bPushAndReplace_QTR = False
            QueryTableResult.bReplaceDimension_QTR = False
            ' SE keeps drill-through allowed; this is the only flag where SE differs from DE.
            QueryTableResult.bDrillThrough_QTR = True
            QueryTableResult.bOrganizeMembers_QTR = False
            QueryTableResult.bCreateMeasure_QTR = False
            QueryTableResult.bAddRemoveMembers_QTR = False
            QueryTableResult.bOther = False
            QueryTableResult.bAddFunction_QTR = False
            QueryTableResult.bShowMe_QTR = False
            QueryTableResult.bHowMany_QTR = False

        ElseIf CubePlayerResultsTableSource.CPEdition1 = "DE" Then
            QueryTableResult.bAddDimension_QTR = False
            QueryTableResult.bRemoveDimension_QTR = False
            QueryTableResult.bRemove_QTR = False
            QueryTableResult.bIsolate_QTR = False
            QueryTableResult.bFilter_QTR = False
            QueryTableResult.bPushToFilter_QTR = False
            QueryTableResult.bMoveToAxis_QTR = False
            QueryTableResult.bPushAndReplace_QTR = False
            QueryTableResult.bReplaceDimension_QTR = False
            ' DE clears drill-through as well, so every flag this method touches ends up False.
            QueryTableResult.bDrillThrough_QTR = False
            QueryTableResult.bOrganizeMembers_QTR = False
            QueryTableResult.bCreateMeasure_QTR = False
            QueryTableResult.bAddRemoveMembers_QTR = False
            QueryTableResult.bOther = False
            QueryTableResult.bAddFunction_QTR = False
            QueryTableResult.bShowMe_QTR = False
            QueryTableResult.bHowMany_QTR = False
        End If

    End Sub

#End Region

End Class
End Namespace
