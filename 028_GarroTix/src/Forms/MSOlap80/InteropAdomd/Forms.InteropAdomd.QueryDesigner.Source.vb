' Rebuilds the popup menu of a dimension-tree source and the drag-drop permissions of the row,
' column, measure and filter targets each time an item in that tree is selected. The handler
' resets the menu, enables the clear commands from how many items each target holds, and switches
' drag-drop off. It then branches on the exact runtime type of the selected object to enable
' commands for that type. For hierarchies, levels, members and local calculated members and sets
' it also extracts an object ID, a dimension name, a hierarchy name and a unique name. If the item
' is not already placed, the dimension/hierarchy lists of rows, columns and filters decide three
' flags that are handed to SetRowColumnFilterMenu.
Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource

#Region " Events to handle from dimensions sources "

''' <summary>
''' MySender is the tree control that raised the selection, and MyData is the selected object;
''' MyData is only read here even though it is passed ByRef. Depending on the path, the handler ends
''' by calling SetRowColumnFilterMenu with group, move and pivot-filter flags, by handing the item
''' to SelectedItem (measures, measure groups, named sets), or by simply returning after enabling
''' type-specific items.
''' </summary>
Protected Overridable Sub OnDimensionSourceItemSelected _
(ByVal MySender As GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDimensionSource, _
ByRef MyData As Object)
    ' The reset is called before any item is touched, so every Enabled value set below is applied
    ' after it and is not undone by it within this call.
    MySender.ResetPopupMenu()
    ' The clear commands depend only on whether each target currently holds items, not on what was
    ' selected; an empty target always gets a disabled clear command.
    MySender.menuClearColumns.Enabled = ColumnDataSource.DataItems.Count > 0
    MySender.menuClearRows.Enabled = RowDataSource.DataItems.Count > 0
    MySender.menuClearFilter.Enabled = FilterDataSource.DataItems.Count > 0
    ' NEW PHOENIX - 28 APRIL 2010
    MySender.menuClearMeasures.Enabled = MeasureDataSource.DataItems.Count > 0
    ' END NEW PHOENIX - 28 APRIL 2010
    ' NEW PHOENIX - 21 MAY 2015
    MySender.menuClearMemberProperties.Enabled = MemberPropertyDataSource.DataItems.Count > 0
    ' END NEW PHOENIX - 21 MAY 2015
    RowDataSource.AllowDragDrop = False
    ' Drag-drop into every target starts disabled for each selection. Within this method, only the
    ' inner-query branch and the named-set branch switch any of these flags back on.
    ColumnDataSource.AllowDragDrop = False
    MeasureDataSource.AllowDragDrop = False
    FilterDataSource.AllowDragDrop = False

    '---------------------------------------------------------------------------------------------
    If MyData Is Nothing Then
        ' With nothing selected, all three placement flags are false and no type-specific item is
        ' enabled.
        SetRowColumnFilterMenu(MySender, False, False, False, MyData)
        Exit Sub
        ' NEW PHOENIX - 24 NOV 2010
    ElseIf TypeOf MyData Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement Then
        ' Or (not OrElse) means CanHold is called on all three targets. If any one of them refuses
        ' the element, placement is disabled as a whole and the method returns here, before the
        ' type switch below.
        If Not RowDataSource.CanHold(CType(MyData, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)) _
        Or Not ColumnDataSource.CanHold(CType(MyData, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)) _
        Or Not FilterDataSource.CanHold(CType(MyData, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement)) Then
            ' After placement is disabled, a refused element can still expose edit, delete and
            ' export, but only if it is a named set of local calculated scope.
            SetRowColumnFilterMenu(MySender, False, False, False, MyData)

            ' NEW PHOENIX - 16 NOV 2011
            If MyData.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet) Then
                If CType(MyData, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet).SetScope = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetScopeType.LocalCalculated Then
                    ' The whole block is skipped when menuDelete is Nothing.
                    If Not MySender.menuDelete Is Nothing Then
                        MySender.menuEdit.Enabled = True
                        MySender.menuDelete.Enabled = True
                        MySender.MenuExportLocal.Enabled = True
                        ' Export to the master store follows the licence flag, while local export
                        ' is always enabled for these items.
                        MySender.MenuExportMaster.Enabled = Me.IsMasterLicence
                    End If
                End If
            End If
            ' END NEW PHOENIX - 16 NOV 2011

            Exit Sub
        End If
        ' END NEW PHOENIX - 24 NOV 2010
    End If

    '----------------------------------------------------------------------------------------
    Dim ObjectType As String = String.Empty
    ' These strings stay empty unless the hierarchy, level, member, local calculated member or
    ' local calculated set branch fills them. Any other type that leaves the Select falls into the
    ' empty-string checks below and returns without placement logic.
    Dim HeirarchyID As String = String.Empty
    Dim dimensionName As String = String.Empty
    Dim HeirarchyName As String = String.Empty
    Dim UniqueName As String = String.Empty

    ' The full type name is consulted only when rows, columns and filters are all empty, where
    ' AllowFilter decides from it whether the item may become a pivot filter.
    ObjectType = MyData.GetType().FullName

    ' Select Case True runs the first Case whose expression is True. Every Case compares exact
    ' types, so a derived type matches nothing and simply falls through with empty strings. Case
    ' bodies that are empty (collections such as groups, dimensions, levels, members, measures)
    ' enable nothing beyond the reset state.
    Select Case True
        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroups)

            ' NEW PHOENIX - 12 OCTOBER 2010 concerning ticket 320
        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup)
            ' A single inner query group can be deleted; the collection of groups above gets no
            ' commands.
            If Not MySender.menuDelete Is Nothing Then MySender.menuDelete.Enabled = True
            ' END NEW PHOENIX - 12 OCTOBER 2010 concerning ticket 320

            ' NEW ATHENA - 29 SEPTEMBER 2011 concerning ticket 1301
        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery)
            Dim CPInnerQuery As Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery = CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery)
            If CPInnerQuery Is Nothing Then Exit Sub
            ' The Tag is cleared before the enabled state is worked out, so a disabled
            ' add-to-filter item never carries an inner query from an earlier selection. It is set
            ' again at the end of this block only when the item ends up enabled.
            MySender.menuOlapAddToFilter.Tag = Nothing
            ' The first test refuses an inner query that is already in the filter. When the filter
            ' holds any items at all, IsInnerQueryAllowed gets a further veto. With an empty
            ' filter, only the presence test applies, so the item is enabled.
            MySender.menuOlapAddToFilter.Enabled = (Not Me.FilterDataSource.IsItemPresent(CPInnerQuery))
            If MySender.menuOlapAddToFilter.Enabled AndAlso Me.FilterDataSource.DataItems.Count > 0 Then MySender.menuOlapAddToFilter.Enabled = Me.FilterDataSource.IsInnerQueryAllowed()
            ' Filter drag-drop mirrors the menu decision, so dropping an inner query onto the
            ' filter is allowed exactly when the menu command is.
            FilterDataSource.AllowDragDrop = MySender.menuOlapAddToFilter.Enabled
            If MySender.menuOlapAddToFilter.Enabled Then MySender.menuOlapAddToFilter.Tag = CPInnerQuery
            ' NEW ATHENA - 29 SEPTEMBER 2011 concerning ticket 1301
            If Not MySender.menuEdit Is Nothing Then MySender.menuEdit.Enabled = True
            ' Inner queries always return here, so the placement logic further down never runs for
            ' them.
            If Not MySender.menuDelete Is Nothing Then MySender.menuDelete.Enabled = True
            ' END NEW ATHENA - 29 SEPTEMBER 2011 concerning ticket 1301
            Exit Sub

        ' Cube and Dimensions collections enable nothing and leave the method through the
        ' empty-string checks.
        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Cube)

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Dimensions)

            ' NEW PHOENIX - 4 FEBRUARY 2010
        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Dimension)
            Dim [DIM] As Connectors.MSOlap80.AdomdInterop.Server.Dimension = _
            CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.Dimension)
            If [DIM] Is Nothing Then Exit Sub
            ' Only the measures dimension offers creating a measure group. Dimensions leave the
            ' identifier strings empty, so they never reach the placement logic.
            If [DIM].IsMeasureDimension AndAlso Not MySender.menuCreateMeasureGroup Is Nothing Then
                MySender.menuCreateMeasureGroup.Enabled = True
            End If
            ' END NEW PHOENIX - 4 FEBRUARY 2010

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Heirarchies)

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
            Dim HR As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = _
            CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
            If HR Is Nothing Then Exit Sub
            ' For a hierarchy, both HeirarchyName and UniqueName take the hierarchy's own unique
            ' name. The dimension name is taken from the parent dimension as is, with no trimming.
            HeirarchyID = HR.ObjectID
            dimensionName = HR.Dimension.UniqueName
            HeirarchyName = HR.UniqueName
            UniqueName = HR.UniqueName

            ' Calculated members and sets are offered on a hierarchy; the hierarchy then continues
            ' to the placement checks.
            If Not MySender.menuCreateCalculatedMember Is Nothing Then MySender.menuCreateCalculatedMember.Enabled = True
            If Not MySender.menuCreateCalculatedSet Is Nothing Then MySender.menuCreateCalculatedSet.Enabled = True

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Levels)

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Level)
            Dim Lvl As Connectors.MSOlap80.AdomdInterop.Server.Level = _
            CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.Level)
            If Lvl Is Nothing Then Exit Sub
            ' A level supplies its own unique name, but the hierarchy and dimension names come
            ' from properties stored on the level itself.
            HeirarchyID = Lvl.ObjectID
            dimensionName = Lvl.DimensionUniqueName
            HeirarchyName = Lvl.HierarchyUniqueName
            UniqueName = Lvl.UniqueName

            ' InStr is 1-based and returns 0 when "].[" is absent. Left(..., found) keeps the text
            ' up to and including the closing bracket. For example, "[Date].[Calendar]" finds the
            ' separator at position 6, giving "[Date]". "[Date]" has no separator and stays
            ' unchanged.
            Dim found As Integer = InStr(1, dimensionName, "].[", CompareMethod.Text)
            If found > 0 Then dimensionName = Microsoft.VisualBasic.Left(dimensionName, found)

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Members)

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Member)
            Dim Mem As Connectors.MSOlap80.AdomdInterop.Server.Member = _
            CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.Member)
            If Mem Is Nothing Then Exit Sub
            HeirarchyID = Mem.ObjectID
            ' A member's hierarchy and dimension names come from the level it belongs to, so a
            ' member whose Level is Nothing would fail here.
            dimensionName = Mem.Level.DimensionUniqueName
            HeirarchyName = Mem.Level.HierarchyUniqueName
            UniqueName = Mem.UniqueName

            Dim found As Integer = InStr(1, dimensionName, "].[", CompareMethod.Text)
            ' The same trimming as for levels, so that dimensionName can be compared with the
            ' plain dimension entries the targets report.
            If found > 0 Then dimensionName = Microsoft.VisualBasic.Left(dimensionName, found)

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Measures)

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.Measure)
            Dim MSR As Connectors.MSOlap80.AdomdInterop.Server.Measure = _
            CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.Measure)
            If MSR Is Nothing Then Exit Sub
            ' A measure without a dimension returns before SelectedItem, leaving only the reset
            ' state.
            If MSR.Dimension Is Nothing Then Exit Sub
            If MSR.Dimension.IsMeasureDimension Then
                ' Copy is offered only for measures of the measures dimension, and every other
                ' command for a measure sits inside this condition.
                MySender.menuCopy.Enabled = True
                ' NEW PHOENIX - 4 MARCH 2010
                If Not MSR.MeasureGroup Is Nothing Then
                    ' Delete applies to any measure in a calculated measure group. Edit applies
                    ' only when the measure is also of local calculated scope.
                    If MSR.MeasureGroup.MeasureGroupType = Connectors.MSOlap80.AdomdInterop.Server.MeasureGroupEnum.CalculatedMeasureGroup Then
                        If MSR.MeasureScope = Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.LocalCalculatedMeasure Then MySender.menuEdit.Enabled = True
                        MySender.menuDelete.Enabled = True
                    End If

                    ' NEW PHOENIX - 15 DECEMBER 2010
                    If MSR.MeasureScope = Connectors.MSOlap80.AdomdInterop.Server.MeasureScopeEnum.LocalCalculatedMeasure Then
                        ' Export depends on the measure's scope alone, not on the group type, but
                        ' it still requires a non-Nothing measure group.
                        MySender.MenuExportLocal.Enabled = True
                        MySender.MenuExportMaster.Enabled = Me.IsMasterLicence
                    End If
                    ' END NEW PHOENIX - 15 DECEMBER 2010
                End If
                ' END NEW PHOENIX - 4 MARCH 2010
            End If

            ' Measures are handed to SelectedItem and the method returns, so row/column/filter
            ' placement below is never worked out for them.
            SelectedItem(MySender, MSR)
            Exit Sub

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroups)

            ' NEW PHOENIX - 12 FEBRUARY 2010
        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup)
            Dim CPMG As Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup = _
            CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup)
            If CPMG Is Nothing Then Exit Sub
            ' Only calculated measure groups take new measures, deletion, paste and import.
            ' Server-defined groups keep the reset state for these items.
            If CPMG.MeasureGroupType = Connectors.MSOlap80.AdomdInterop.Server.MeasureGroupEnum.CalculatedMeasureGroup Then
                If Not MySender.menuCreateMeasure Is Nothing Then MySender.menuCreateMeasure.Enabled = True
                MySender.menuDelete.Enabled = True
                ' Paste depends on the Tag of the copy item; that Tag is not set in this method.
                MySender.menuPaste.Enabled = (Not MySender.menuCopy.Tag Is Nothing)
                MySender.MenuImportLocal.Enabled = True
                MySender.MenuImportMaster.Enabled = True
            End If
            ' A group with no measure collection, or an empty one, returns before SelectedItem, so
            ' it is not passed on as a selected item.
            If CPMG.Measures Is Nothing Then Exit Sub
            If CPMG.Measures.Count <= 0 Then Exit Sub
            SelectedItem(MySender, CPMG)
            Exit Sub

            ' END NEW PHOENIX - 12 FEBRUARY 2010

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroups)
            ' A new named set group can be created from the collection of groups.
            If Not MySender.menuCreateNamedSetGroup Is Nothing Then MySender.menuCreateNamedSetGroup.Enabled = True

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup)
            Dim setGrp As Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup = _
            CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup)

            ' Only user-defined groups accept new sets, deletion and import; other group types
            ' keep the reset state for these items.
            If setGrp.NamedSetGroupType = Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroupEnum.UserDefined Then
                If Not MySender.menuCreateNamedSet Is Nothing Then MySender.menuCreateNamedSet.Enabled = True

                ' NEW PHOENIX - 16 NOV 2011
                MySender.menuDelete.Enabled = True
                ' END NEW PHOENIX - 16 NOV 2011

                ' NEW ATHENA - 20 FEBRUARY 2012
                MySender.MenuImportLocal.Enabled = True
                MySender.MenuImportMaster.Enabled = True
                ' END NEW ATHENA - 20 FEBRUARY 2012
            End If

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.NamedSets)

        ' Named sets reach this branch only when all three targets can hold them; otherwise they
        ' already returned in the CanHold check above.
        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
            ' NEW PHOENIX - 16 NOV 2011
            If CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.NamedSet).SetScope = Connectors.MSOlap80.AdomdInterop.Server.NamedSetScopeType.LocalCalculated Then
                If Not MySender.menuDelete Is Nothing Then
                    MySender.menuEdit.Enabled = True
                    MySender.menuDelete.Enabled = True
                    MySender.MenuExportLocal.Enabled = True
                    MySender.MenuExportMaster.Enabled = Me.IsMasterLicence
                End If
            End If
            ' END NEW PHOENIX - 16 NOV 2011
            SelectedItem(MySender, CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.NamedSet))
            ' SelectedItem runs first, and the menu and drag-drop settings below are applied after
            ' it.
            If CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.NamedSet).Heirarchies.Count = 1 Then
                ' With exactly one hierarchy, the set's Heirarchy.UniqueName is overwritten from
                ' its single entry. This changes the set object itself, not just the menu.
                CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.NamedSet).Heirarchy.UniqueName = CType(CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.NamedSet).Heirarchies(0), Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                ' NEW PHOENIX - 15 NOV 2011
                ' Heirarchy calculated Sets are not usable into filters
                MySender.menuOlapAddToFilter.Enabled = (CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.NamedSet).SetScope = Connectors.MSOlap80.AdomdInterop.Server.NamedSetScopeType.MDXQuery)
            Else
                ' A set spanning zero or several hierarchies can never be added to the filter. A
                ' single-hierarchy set can be added to the filter only when its scope is MDXQuery.
                MySender.menuOlapAddToFilter.Enabled = False
                ' END NEW PHOENIX - 15 NOV 2011
            End If
            ' The add-to-rows and add-to-columns states are read after SelectedItem has run, and
            ' whatever they hold at this point becomes the drag-drop permission for each target.
            RowDataSource.AllowDragDrop = MySender.menuOlapAddToRows.Enabled
            ColumnDataSource.AllowDragDrop = MySender.menuOlapAddToColumns.Enabled
            FilterDataSource.AllowDragDrop = MySender.menuOlapAddToFilter.Enabled
            Exit Sub

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.KPIs)
            If Not MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.KPIs) Then Exit Sub

            Dim MyKpis As Connectors.MSOlap80.AdomdInterop.Server.KPIs = _
                CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.KPIs)
            ' View KPIs is offered only when the collection holds at least one KPI.
            If MyKpis.Count <= 0 Then Exit Sub
            If Not MySender.menuViewKPIs Is Nothing Then MySender.menuViewKPIs.Enabled = True
            Exit Sub

        ' PrepareKPIMenus receives this form and the KPI. Afterwards the identifier strings are
        ' still empty, so the method returns at the checks below.
        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.KPI)

            ' NEW PHOENIX - 14 JANUARY 2010
            MySender.PrepareKPIMenus(Me, CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.KPI))
            ' END NEW PHOENIX - 14 JANUARY 2010
            ' NEW PHOENIX - 5 APRIL 2010
        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMembers)
            ' The collection of local calculated members offers creation and import, but no
            ' placement.
            If Not MySender.menuCreateCalculatedMember Is Nothing Then MySender.menuCreateCalculatedMember.Enabled = True
            MySender.MenuImportLocal.Enabled = True
            MySender.MenuImportMaster.Enabled = True

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
            Dim MyCalculatedMember As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = _
            CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
            If MyCalculatedMember Is Nothing Then Exit Sub
            ' A local calculated member is treated like a member: its names come from its level,
            ' and it continues on to the placement logic.
            HeirarchyID = MyCalculatedMember.ObjectID
            dimensionName = MyCalculatedMember.Level.DimensionUniqueName
            HeirarchyName = MyCalculatedMember.Level.HierarchyUniqueName
            UniqueName = MyCalculatedMember.UniqueName

            Dim found As Integer = InStr(1, dimensionName, "].[", CompareMethod.Text)
            If found > 0 Then dimensionName = Microsoft.VisualBasic.Left(dimensionName, found)


            ' Only menuDelete is tested before edit and delete are enabled.
            If Not MySender.menuDelete Is Nothing Then
                MySender.menuEdit.Enabled = True
                MySender.menuDelete.Enabled = True
            End If
            ' NEW PHOENIX - 15 DECEMBER 2010
            MySender.MenuExportLocal.Enabled = True
            ' Unlike measures and named sets, local calculated members always offer local export,
            ' with master export following the licence flag.
            MySender.MenuExportMaster.Enabled = Me.IsMasterLicence
            ' END NEW PHOENIX - 15 DECEMBER 2010

            ' END NEW PHOENIX - 5 APRIL 2010

            ' NEW PHOENIX - 5 APRIL 2010
        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSets)
            ' The collection of local calculated sets offers creation and import, but no
            ' placement.
            If Not MySender.menuCreateCalculatedSet Is Nothing Then MySender.menuCreateCalculatedSet.Enabled = True
            MySender.MenuImportLocal.Enabled = True
            MySender.MenuImportMaster.Enabled = True

        Case MyData.GetType() Is GetType(Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
            Dim MyCalculatedSet As Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = _
            CType(MyData, Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
            If MyCalculatedSet Is Nothing Then Exit Sub
            HeirarchyID = MyCalculatedSet.ObjectID
            ' A local calculated set takes its names from its own Dimension and Heirarchy, not
            ' from a level, and the dimension name is trimmed the same way.
            dimensionName = MyCalculatedSet.Dimension.UniqueName
            HeirarchyName = MyCalculatedSet.Heirarchy.UniqueName
            UniqueName = MyCalculatedSet.UniqueName

            Dim found As Integer = InStr(1, dimensionName, "].[", CompareMethod.Text)
            If found > 0 Then dimensionName = Microsoft.VisualBasic.Left(dimensionName, found)

            If Not MySender.menuDelete Is Nothing Then
                MySender.menuEdit.Enabled = True
                MySender.menuDelete.Enabled = True
            End If
            ' NEW PHOENIX - 16 NOV 2011
            If Not MySender.menuCreateCalculatedMember Is Nothing Then MySender.menuCreateCalculatedMember.Enabled = True
            ' END NEW PHOENIX - 16 NOV 2011
            ' NEW PHOENIX - 15 DECEMBER 2010
            MySender.MenuExportLocal.Enabled = True
            ' Calculated sets also offer creating a calculated member, besides edit, delete and
            ' export.
            MySender.MenuExportMaster.Enabled = Me.IsMasterLicence
            ' END NEW PHOENIX - 15 DECEMBER 2010

            ' END NEW PHOENIX - 5 APRIL 2010
    End Select
    '-----------------------------------------------------------------------------------------------

    If HeirarchyID Is Nothing Then Exit Sub
    ' Only the hierarchy, level, member and local calculated member and set branches fill all four
    ' strings. Every other type, and any of these with a missing name, stops here without
    ' SetRowColumnFilterMenu being called.
    If dimensionName Is Nothing Then Exit Sub
    If HeirarchyName Is Nothing Then Exit Sub
    If UniqueName Is Nothing Then Exit Sub
    If HeirarchyID = "" Then Exit Sub
    If dimensionName = "" Then Exit Sub
    If HeirarchyName = "" Then Exit Sub
    If UniqueName = "" Then Exit Sub

    '--------------------------------------------------------------------------------------------------

    Dim Included As Boolean = False
    ' The targets are checked in the order rows, columns, measures, filter, stopping at the first
    ' hit. An item that is already placed anywhere gets none of the placement flags set.
    Included = RowDataSource.IsItemPresent(HeirarchyID, UniqueName)
    If Included Then Exit Sub
    Included = ColumnDataSource.IsItemPresent(HeirarchyID, UniqueName)
    If Included Then Exit Sub
    Included = MeasureDataSource.IsItemPresent(HeirarchyID, UniqueName)
    If Included Then Exit Sub
    Included = FilterDataSource.IsItemPresent(HeirarchyID, UniqueName)
    If Included Then Exit Sub
    Dim RowDimensionsArray As String() = Nothing
    Dim RowHeirarchiesArray As String() = Nothing
    Dim ColumnDimensionsArray As String() = Nothing
    Dim ColumnHeirarchiesArray As String() = Nothing
    Dim FilterDimensionsArray As String() = Nothing
    Dim FilterHeirarchiesArray As String() = Nothing


    ' The arrays start as Nothing and are filled by the calls. An array that is still Nothing
    ' afterwards counts as an empty target. Index i of a dimensions array pairs with index i of
    ' its hierarchies array, and every loop below relies on that pairing.
    RowDataSource.GetDimensions(RowDimensionsArray, RowHeirarchiesArray)
    ColumnDataSource.GetDimensions(ColumnDimensionsArray, ColumnHeirarchiesArray)
    FilterDataSource.GetDimensions(FilterDimensionsArray, FilterHeirarchiesArray)

    Dim CanGroup As Boolean = False
    Dim CanMove As Boolean = False
    Dim CanBePivotFilter As Boolean = False
    ' The three empty flags give eight combinations. The trailing markers read rows, columns,
    ' filters, with x for empty and y for holding entries.
    Dim RowsEmpty As Boolean = (RowDimensionsArray Is Nothing)
    Dim ColumnsEmpty As Boolean = (ColumnDimensionsArray Is Nothing)
    Dim FiltersEmpty As Boolean = (FilterDimensionsArray Is Nothing)
    ' When nothing is placed yet, grouping and moving are allowed, and AllowFilter alone decides
    ' the pivot filter flag, overriding the True set just before it.
    If RowsEmpty And ColumnsEmpty And FiltersEmpty Then ''xxx
        CanGroup = True
        CanMove = True
        CanBePivotFilter = True
        CanBePivotFilter = AllowFilter(ObjectType)
        SetRowColumnFilterMenu(MySender, CanGroup, CanMove, CanBePivotFilter, MyData)
    ElseIf RowsEmpty And ColumnsEmpty And Not FiltersEmpty Then ''xxy
        CanGroup = True
        CanMove = True
        CanBePivotFilter = True
        If Not FilterDimensionsArray Is Nothing Then
            If FilterDimensionsArray.Length > 0 Then
                Dim found As Integer
                ' String.Equals is an ordinal, case-sensitive comparison. A filter entry "[date]"
                ' therefore does not match a selected dimension "[Date]", and the flags stay True.
                For found = FilterDimensionsArray.GetLowerBound(0) To FilterDimensionsArray.GetUpperBound(0)
                    If FilterDimensionsArray(found).Equals(dimensionName) Then
                        ' This test can only succeed when the selected item's own dimension name
                        ' is exactly "[Measures]". In that case the item can be neither grouped,
                        ' moved nor used as a pivot filter.
                        If FilterDimensionsArray(found).Equals("[Measures]") Then
                            CanGroup = False
                            CanMove = False
                            CanBePivotFilter = False
                            Exit For
                        End If
                        If FilterHeirarchiesArray(found).Equals(HeirarchyName) Then
                            CanGroup = False
                            CanMove = False
                            CanBePivotFilter = True
                            Exit For
                        End If
                    End If
                Next
                ' When the array exists but has length zero, this call is skipped and the menu
                ' keeps its reset state. The same holds for every other branch below.
                SetRowColumnFilterMenu(MySender, CanGroup, CanMove, CanBePivotFilter, MyData)
                Exit Sub
            End If
        End If
    ElseIf RowsEmpty And Not ColumnsEmpty And FiltersEmpty Then ''xyx
        CanGroup = True
        CanMove = True
        CanBePivotFilter = True
        If Not ColumnDimensionsArray Is Nothing Then
            If ColumnDimensionsArray.Length > 0 Then
                Dim found As Integer
                For found = ColumnDimensionsArray.GetLowerBound(0) To ColumnDimensionsArray.GetUpperBound(0)
                    If ColumnDimensionsArray(found).Equals(dimensionName) Then
                        ' A hierarchy already on columns may still be moved, but cannot be grouped
                        ' or used as a pivot filter. For example, selecting a level of
                        ' [Date].[Calendar] while that hierarchy is on columns gives False, True,
                        ' False.
                        If ColumnHeirarchiesArray(found).Equals(HeirarchyName) Then
                            CanGroup = False
                            CanMove = True
                            CanBePivotFilter = False
                            Exit For
                        End If
                    End If
                Next
                SetRowColumnFilterMenu(MySender, CanGroup, CanMove, CanBePivotFilter, MyData)
                Exit Sub
            End If
        End If
    ElseIf RowsEmpty And Not ColumnsEmpty And Not FiltersEmpty Then ''xyy
        CanGroup = True
        CanMove = True
        CanBePivotFilter = True
        If Not ColumnDimensionsArray Is Nothing Then
            If ColumnDimensionsArray.Length > 0 Then
                Dim found As Integer
                For found = ColumnDimensionsArray.GetLowerBound(0) To ColumnDimensionsArray.GetUpperBound(0)
                    If ColumnDimensionsArray(found).Equals(dimensionName) Then
                        If ColumnHeirarchiesArray(found).Equals(HeirarchyName) Then
                            CanGroup = False
                            CanMove = True
                            CanBePivotFilter = False
                            SetRowColumnFilterMenu(MySender, CanGroup, CanMove, CanBePivotFilter, MyData)
                            Exit Sub
                        End If
                    End If
                Next
            End If
        End If
        ' This filter scan repeats the filter-only rules and starts from all three flags True,
        ' because a column scan that finds no match leaves them unchanged.
        If Not FilterDimensionsArray Is Nothing Then
            If FilterDimensionsArray.Length > 0 Then
                Dim found As Integer
                For found = FilterDimensionsArray.GetLowerBound(0) To FilterDimensionsArray.GetUpperBound(0)
                    If FilterDimensionsArray(found).Equals(dimensionName) Then
                        If FilterDimensionsArray(found).Equals("[Measures]") Then
                            CanGroup = False
                            CanMove = False
                            CanBePivotFilter = False
                            Exit For
                        End If
                        If FilterHeirarchiesArray(found).Equals(HeirarchyName) Then
                            CanGroup = False
                            CanMove = False
                            CanBePivotFilter = True
                            Exit For
                        End If
                    End If
                Next
                SetRowColumnFilterMenu(MySender, CanGroup, CanMove, CanBePivotFilter, MyData)
                Exit Sub
            End If
        End If


    ElseIf Not RowsEmpty And ColumnsEmpty And FiltersEmpty Then '' yxx
        CanGroup = True
        CanMove = True
        CanBePivotFilter = True
        If Not RowDimensionsArray Is Nothing Then
            If RowDimensionsArray.Length > 0 Then
                Dim found As Integer
                For found = RowDimensionsArray.GetLowerBound(0) To RowDimensionsArray.GetUpperBound(0)
                    If RowDimensionsArray(found).Equals(dimensionName) Then
                        ' A hierarchy already on rows keeps grouping allowed but refuses moving
                        ' and pivot filtering, which is the reverse of the column case for
                        ' grouping and moving.
                        If RowHeirarchiesArray(found).Equals(HeirarchyName) Then
                            CanGroup = True
                            CanMove = False
                            CanBePivotFilter = False
                            Exit For
                        End If
                    End If
                Next
                SetRowColumnFilterMenu(MySender, CanGroup, CanMove, CanBePivotFilter, MyData)
                Exit Sub
            End If
        End If
    ElseIf Not RowsEmpty And ColumnsEmpty And Not FiltersEmpty Then '' yxy
        CanGroup = True
        CanMove = True
        CanBePivotFilter = True
        If Not RowDimensionsArray Is Nothing Then
            If RowDimensionsArray.Length > 0 Then
                Dim found As Integer
                For found = RowDimensionsArray.GetLowerBound(0) To RowDimensionsArray.GetUpperBound(0)
                    If RowDimensionsArray(found).Equals(dimensionName) Then
                        If RowHeirarchiesArray(found).Equals(HeirarchyName) Then
                            CanGroup = True
                            CanMove = False
                            CanBePivotFilter = False
                            SetRowColumnFilterMenu(MySender, CanGroup, CanMove, CanBePivotFilter, MyData)
                            Exit Sub
                        End If
                    End If
                Next
            End If
        End If
        ' Reached only when no row entry matched on both dimension and hierarchy, so the flags are
        ' still all True when this scan starts.
        If Not FilterDimensionsArray Is Nothing Then
            If FilterDimensionsArray.Length > 0 Then
                Dim found As Integer
                For found = FilterDimensionsArray.GetLowerBound(0) To FilterDimensionsArray.GetUpperBound(0)
                    If FilterDimensionsArray(found).Equals(dimensionName) Then
                        If FilterDimensionsArray(found).Equals("[Measures]") Then
                            CanGroup = False
                            CanMove = False
                            CanBePivotFilter = False
                            Exit For
                        End If
                        If FilterHeirarchiesArray(found).Equals(HeirarchyName) Then
                            CanGroup = False
                            CanMove = False
                            CanBePivotFilter = True
                            Exit For
                        End If
                    End If
                Next
                SetRowColumnFilterMenu(MySender, CanGroup, CanMove, CanBePivotFilter, MyData)
                Exit Sub
            End If
        End If
    ElseIf Not RowsEmpty And Not ColumnsEmpty And FiltersEmpty Then '' yyx

        CanGroup = True
        CanMove = True
        CanBePivotFilter = True
        If Not RowDimensionsArray Is Nothing Then
            If RowDimensionsArray.Length > 0 Then
                Dim found As Integer
                For found = RowDimensionsArray.GetLowerBound(0) To RowDimensionsArray.GetUpperBound(0)
                    If RowDimensionsArray(found).Equals(dimensionName) Then
                        If RowHeirarchiesArray(found).Equals(HeirarchyName) Then
                            CanGroup = True
                            CanMove = False
                            CanBePivotFilter = False
                            SetRowColumnFilterMenu(MySender, CanGroup, CanMove, CanBePivotFilter, MyData)
                            Exit Sub
                        End If
                    End If
                Next
            End If
        End If
        If Not ColumnDimensionsArray Is Nothing Then
            If ColumnDimensionsArray.Length > 0 Then
                Dim found As Integer
                For found = ColumnDimensionsArray.GetLowerBound(0) To ColumnDimensionsArray.GetUpperBound(0)
                    If ColumnDimensionsArray(found).Equals(dimensionName) Then
                        If ColumnHeirarchiesArray(found).Equals(HeirarchyName) Then
                            CanGroup = False
                            CanMove = True
                            CanBePivotFilter = False
                            Exit For
                        End If
                    End If
                Next
                ' The flags are sent even when no column entry matched, giving all three True.
                SetRowColumnFilterMenu(MySender, CanGroup, CanMove, CanBePivotFilter, MyData)
                Exit Sub
            End If
        End If
    ElseIf Not RowsEmpty And Not ColumnsEmpty And Not FiltersEmpty Then '' yyy
        CanGroup = True
        CanMove = True
        CanBePivotFilter = True
        If Not RowDimensionsArray Is Nothing Then
            If RowDimensionsArray.Length > 0 Then
                Dim found As Integer
                For found = RowDimensionsArray.GetLowerBound(0) To RowDimensionsArray.GetUpperBound(0)
                    If RowDimensionsArray(found).Equals(dimensionName) Then
                        If RowHeirarchiesArray(found).Equals(HeirarchyName) Then
                            CanGroup = True
                            CanMove = False
                            CanBePivotFilter = False
                            SetRowColumnFilterMenu(MySender, CanGroup, CanMove, CanBePivotFilter, MyData)
                            Exit Sub
                        End If
                    End If
                Next
            End If
        End If
        If Not ColumnDimensionsArray Is Nothing Then
            If ColumnDimensionsArray.Length > 0 Then
                Dim found As Integer
                For found = ColumnDimensionsArray.GetLowerBound(0) To ColumnDimensionsArray.GetUpperBound(0)
                    If ColumnDimensionsArray(found).Equals(dimensionName) Then
                        If ColumnHeirarchiesArray(found).Equals(HeirarchyName) Then
                            CanGroup = False
                            CanMove = True
                            CanBePivotFilter = False
                            SetRowColumnFilterMenu(MySender, CanGroup, CanMove, CanBePivotFilter, MyData)
                            Exit Sub
                        End If
                    End If
                Next
            End If
        End If
        If Not FilterDimensionsArray Is Nothing Then
            If FilterDimensionsArray.Length > 0 Then
                Dim found As Integer
                For found = FilterDimensionsArray.GetLowerBound(0) To FilterDimensionsArray.GetUpperBound(0)
                    If FilterDimensionsArray(found).Equals(dimensionName) Then
                        If FilterDimensionsArray(found).Equals("[Measures]") Then
                            CanGroup = False
                            CanMove = False
                            CanBePivotFilter = False
                            Exit For
                        End If
                        If FilterHeirarchiesArray(found).Equals(HeirarchyName) Then
                            CanGroup = False
                            CanMove = False
                            CanBePivotFilter = True
                            Exit For
                        End If
                    End If
                Next
                ' This is the last step of the method. An item that matched nothing arrives here
                ' with all three flags still True.
                SetRowColumnFilterMenu(MySender, CanGroup, CanMove, CanBePivotFilter, MyData)
            Else
            End If
        Else

        End If
    Else

    End If

End Sub

#End Region

End Class

End Namespace
