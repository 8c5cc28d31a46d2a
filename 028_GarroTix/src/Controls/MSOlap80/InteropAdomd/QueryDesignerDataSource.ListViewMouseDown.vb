' Rebuilds the state of the query designer list view's popup menu on each mouse press. The handler
' first hides or disables the optional and context items. It leaves early when the data type is
' undefined, the parent is busy, the list is empty, or no tagged entry lies under the pointer.
' Otherwise it stores the entry's Tag in mvarSelectedItem and raises PropertyChanged with it. It
' then picks menu items by the Tag's exact runtime type, and for CPMember, TimeMember and
' RangeMember it also reads their options, period lists and time dimension. The aggregate item and
' its separator are created on first need and appended to PopupMenu, and exceptions outside the
' inner Try blocks go to Utility.E.
Imports Microsoft.AnalysisServices

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports C1.Win.C1FlexGrid
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
	Inherits BaseToolBarListView

    ''' <summary>
    ''' Handles every mouse press on the list, whatever the button, since e.Button is never read,
    ''' and passes e.X and e.Y to NodeHitTest. mvarAllowDragDrop and mvarSelectedItem are cleared
    ''' first; this handler never sets mvarAllowDragDrop again, and sets mvarSelectedItem only after
    ''' all the early exits. Items reset after an exit point keep their state from the previous
    ''' press when that exit is taken. For example, MenuEdit keeps its old Enabled value when
    ''' DataType is Undefined.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		'Returns the item that the pointer is hovering over 
		Dim hitTestInfo As ListViewItem
		' Declared without a value, so the ToolStripButtonEnable event is raised with ref still
		' Nothing. ref receives the entry's Tag only after the hit test, just before the
		' ItemSelected event, and it then also becomes mvarSelectedItem.
		Dim ref As Object
        '---------------------------------------------------------------------------------
        Try
            '---------------------------------------------------------------------------------
            mvarAllowDragDrop = False
            '---------------------------------------------------------------------------------
            ' default reset item selection
            '---------------------------------------------------------------------------------
            mvarSelectedItem = Nothing

			' Each of these optional items may be Nothing, so each is hidden only when it exists.
			' Hiding them before any exit means that a press on empty space or on an untagged
			' entry does not keep items that an earlier selection showed.
			If Not MenuReorderTuple Is Nothing Then MenuReorderTuple.Visible = False
			If Not MenuTimeFunction Is Nothing Then MenuTimeFunction.Visible = False
			If Not MenuTimeFunction_Sep Is Nothing Then MenuTimeFunction_Sep.Visible = False
			' The aggregate separator and item are hidden on every press. They are shown again
			' only by the CPMember, TimeMember and RangeMember branches, which also create them
			' when they do not yet exist.
			If Not MenuAggregate_Sep Is Nothing Then MenuAggregate_Sep.Visible = False
			If Not MenuAggregate Is Nothing Then MenuAggregate.Visible = False
			' In this handler the create and create-set items have their Visible set only here.
			' Later steps reach them only through calls to MenuCreateEnable and
			' MenuCreateSetEnable.
			If Not MenuCreate_Sep Is Nothing Then MenuCreate_Sep.Visible = False
			If Not MenuCreate Is Nothing Then MenuCreate.Visible = False
			If Not MenuCreateSet1_Sep Is Nothing Then MenuCreateSet1_Sep.Visible = False
			If Not MenuCreateSet1 Is Nothing Then MenuCreateSet1.Visible = False
			If Not MenuMemberFunction_Sep Is Nothing Then MenuMemberFunction_Sep.Visible = False
			' Visible and Enabled are reset here without a null check, so MenuUseAsWith must already
			' exist. Enabled is changed again only by the CPMember, TimeMember and RangeMember
			' branches.
			MenuUseAsWith.Visible = False
			MenuUseAsWith.Enabled = True
            ' nothing to do if undefined
            '---------------------------------------------------------------------------------
            If (Me.DataType = DataTypeEnum.Undefined) Then Return

            ' default enable settings
            '---------------------------------------------------------------------------------
            MenuEdit.Enabled = True
            ' Delete and select all stay off unless a tagged entry is found under the pointer. At
            ' that point both are recomputed from the item count.
            MenuDelete.Enabled = False
            MenuSelectAll.Enabled = False

            '-----------------------------------------------------------------------
            If Me.ListViewControl.Items.Count > 0 AndAlso Me.ListViewControl.SelectedItems.Count > 0 Then
                ' Copy depends on the list's current selection, not on the entry under the
                ' pointer.
                MenuCopyToClipboard.Enabled = True
            Else
                ' Copy is decided before the busy check and the empty-list exit, so it is updated
                ' even on presses that end at one of those exits.
                MenuCopyToClipboard.Enabled = False
            End If
            '-----------------------------------------------------------------------
            OnMenuCheckClipboard_External(Me, Nothing)
            '-----------------------------------------------------------------------
            If ExternalClipboardEmpty Then
                ' Paste follows ExternalClipboardEmpty as it stands after the
                ' OnMenuCheckClipboard_External call just above. That call is made with this
                ' control as sender and Nothing as event data before the flag is read.
                MenuPasteFromClipboard.Enabled = False
            Else
                MenuPasteFromClipboard.Enabled = True
            End If
            ' default disable settings (set elsewhere)
            '---------------------------------------------------------------------------------
            Me.MenuMoveToRows.Enabled = False
            ' Move to rows, columns and filter are disabled on every press that gets this far, and
            ' nothing later in this handler enables them again.
            Me.MenuMoveToColumns.Enabled = False
            Me.MenuMoveToFilter.Enabled = False
            ' Move up and move down are recomputed from the entry's index once a tagged entry is
            ' found. Every earlier exit leaves both off.
            Me.MenuMoveUp.Enabled = False
            Me.MenuMoveDown.Enabled = False
            Me.MenuProperties.Enabled = False
            ' In this handler only the CPMember branch sets member functions visible directly.
            ' Both the Member and CPMember branches also pass this item to
            ' PrepareExtendedPropertiesMenu after it has been reset.
            Me.MenuMemberFunctions.Enabled = False
            Me.MenuMemberFunctions.Visible = False
            ' Both the inner-function item and its separator must exist, or neither is reset.
            ' Clearing Tag keeps a previous entry from staying attached while the submenu is
            ' hidden.
            If Not MenuInnerFunctions Is Nothing AndAlso Not MenuInnerFunction_Sep Is Nothing Then
                MenuInnerFunctions.Tag = Nothing
                MenuInnerFunctions.Enabled = False
                MenuInnerFunctions.Visible = False
                MenuInnerFunction_Sep.Visible = False
            End If
            ' The calculated-measure, simple-calculation and template items are enabled again only
            ' inside the Measure block below, so every other entry type leaves them disabled.
            ' Their Visible value is not reset here.
            If Not Me.MenuCalculatedMeasure Is Nothing Then Me.MenuCalculatedMeasure.Enabled = False
            If Not Me.MenuMeasureSimpleCalculation Is Nothing Then Me.MenuMeasureSimpleCalculation.Enabled = False
            If Not Me.MenuMeasureTemplateSimpleCalculations_200 Is Nothing Then Me.MenuMeasureTemplateSimpleCalculations_200.Enabled = False
            If Not Me.MenuMeasureTemplateSimpleCalculations_300 Is Nothing Then Me.MenuMeasureTemplateSimpleCalculations_300.Enabled = False
            If Not Me.MenuMeasureTemplate_100 Is Nothing Then Me.MenuMeasureTemplate_100.Enabled = False
            If Not Me.MenuMeasureSimpleCalculation Is Nothing Then Me.MenuMeasureSimpleCalculation.Enabled = False
            ' Find and designer parameter start disabled. Find is enabled by the Measure block and
            ' by the Member, Level, CPLevel, CPMember, TimeMember and RangeMember branches.
            ' Designer parameter is enabled by the Measure check before the Select and by the
            ' Member, Level, TimeMember and RangeMember branches.
            If Not Me.MenuFind Is Nothing Then Me.MenuFind.Enabled = False
            If Not Me.MenuDesignerParameter Is Nothing Then Me.MenuDesignerParameter.Enabled = False
            ' prepare property update
            '---------------------------------------------------------------------------------
            RaiseEvent PropertyChanged(Me, PropertyEnum.ToolStripButtonEnable, ref)
            '---------------------------------------------------------------------------------
            If Me.IsCPParentBusy Then Return
            ' default all caclulated properties (set in function)
            '---------------------------------------------------------------------------------
            If Not Me.MenuItemDimFunctions Is Nothing Then Me.MenuItemDimFunctions.Enabled = False
            ' empty list view
            '---------------------------------------------------------------------------------
            If ListViewControl.Items Is Nothing Then Exit Sub
            ' For an empty list, delete and select all stay disabled and nothing is selected.
            If ListViewControl.Items.Count <= 0 Then Exit Sub
            '---------------------------------------------------------------------------------
            ' find item selected
            '---------------------------------------------------------------------------------
            hitTestInfo = NodeHitTest(e.X, e.Y)

            ' no item means exit
            '---------------------------------------------------------------------------------
            If hitTestInfo Is Nothing Then Exit Sub
            ' Entries without a Tag carry no designer object. They leave the selection at Nothing
            ' and the menus at their defaults.
            If hitTestInfo.Tag Is Nothing Then Exit Sub
            ' set collection object
            '-----------------------------------------------------------------------------------
            ref = hitTestInfo.Tag

            ' set enable properties
            '-----------------------------------------------------------------------------------
            MenuDelete.Enabled = Me.ListViewControl.Items.Count > 0
            ' Delete is always on at this point, because an empty list has already exited. Select
            ' all needs at least two entries, so with Count = 1 the test 1 > 1 is False and it
            ' stays off.
            MenuSelectAll.Enabled = Me.ListViewControl.Items.Count > 1
            ' For a list of 5 entries, a press on Index 0 enables only move down. Index 4 enables
            ' only move up, since 4 < 4 is False, and Index 2 enables both. A one-entry list
            ' enables neither.
            Me.MenuMoveUp.Enabled = hitTestInfo.Index > 0
            Me.MenuMoveDown.Enabled = hitTestInfo.Index < Me.ListViewControl.Items.Count - 1
            ' set collection object
            '-----------------------------------------------------------------------------------
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, ref)
            ' set property item
            '-----------------------------------------------------------------------------------
            mvarSelectedItem = ref
            ' ref is the Tag that was checked at the exit above, so mvarSelectedItem is never
            ' Nothing from here on. The later GetType calls rely on this.
            Me.MenuProperties.Enabled = Not mvarSelectedItem Is Nothing

            ' remove all extended properties found
            '------------------------------------------------------------------------------------
            If Not MenuRemoveFunctions Is Nothing Then MenuRemoveFunctions.Enabled = False
            ' prepare specific menus
            '-----------------------------------------------------------------------------------
            If Not MenuCalculatedMeasure Is Nothing AndAlso mvarSelectedItem.GetType Is GetType(Measure) Then
                ' This block runs only when MenuCalculatedMeasure exists and the entry is exactly
                ' a Measure. Without that item a Measure skips the block, so find, the calculation
                ' and template items and use as with keep their reset values. The
                ' designer-parameter check below still enables designer parameter for it.
                MenuFind.Enabled = True
                ' enable or disable to apply simple calculations
                '----------------------------------------------------------------------------------------
                Dim dtm As Measure = mvarSelectedItem
                ' Calculated and simple-calculation items are shown only for local-cube or
                ' server-cube measures. Use as with is shown for every measure, labelled by
                ' IsVisible.
                If dtm.MeasureScope = MeasureScopeEnum.LocalCube Or dtm.MeasureScope = MeasureScopeEnum.ServerCube Then
                    ' Because mvarSelectedItem is not Nothing here, each of these four assignments
                    ' sets True.
                    Me.MenuCalculatedMeasure.Enabled = Not mvarSelectedItem Is Nothing
                    Me.MenuMeasureSimpleCalculation.Enabled = Not mvarSelectedItem Is Nothing

                    Me.MenuCalculatedMeasure.Visible = Not mvarSelectedItem Is Nothing
                    Me.MenuMeasureSimpleCalculation.Visible = Not mvarSelectedItem Is Nothing
                    ' include use as with in menus
                    '----------------------------------------------------------------------------------------
                    If dtm.MeasureScope <> MeasureScopeEnum.CalculatedMember Then
                        ' MenuUseAsWith keeps Enabled True from the reset, and no step on the
                        ' Measure path disables it, so only its visibility and text are chosen for
                        ' a measure.
                        MenuUseAsWith.Visible = True
                        If CType(mvarSelectedItem, Measure).IsVisible Then
                            MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH
                        Else
                            MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH_NOT
                        End If
                    End If
                Else
                    ' The reset at the top only disables these two items, so their Visible value
                    ' carries over between presses. This branch and the one above are the only
                    ' places in this handler that set it.
                    Me.MenuCalculatedMeasure.Enabled = False
                    Me.MenuMeasureSimpleCalculation.Enabled = False


                    ' include use as with in menus
                    '----------------------------------------------------------------------------------------
                    Me.MenuCalculatedMeasure.Visible = False
                    Me.MenuMeasureSimpleCalculation.Visible = False
                    ' Here use as with is shown with no second scope test, so a measure of any
                    ' other scope gets it too, with its text picked from IsVisible in the same
                    ' way.
                    MenuUseAsWith.Visible = True
                    If CType(mvarSelectedItem, Measure).IsVisible Then
                        MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH
                    Else
                        MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH_NOT
                    End If
                End If
                ' set templates
                '----------------------------------------------------------------------------------------
                If Not Me.MenuMeasureTemplateSimpleCalculations_200 Is Nothing Then Me.MenuMeasureTemplateSimpleCalculations_200.Enabled = True
                ' These come after the scope test, so the simple-calculation item ends enabled for
                ' every Measure that reaches this block. Its Visible value stays the one the scope
                ' test chose.
                If Not Me.MenuMeasureTemplateSimpleCalculations_300 Is Nothing Then Me.MenuMeasureTemplateSimpleCalculations_300.Enabled = True
                If Not Me.MenuMeasureTemplate_100 Is Nothing Then Me.MenuMeasureTemplate_100.Enabled = True
                If Not Me.MenuMeasureSimpleCalculation Is Nothing Then Me.MenuMeasureSimpleCalculation.Enabled = True
            End If
            ' This is accessed without a null check, so MenuDesignerParameter must exist once the
            ' handler gets this far.
            Me.MenuDesignerParameter.Visible = True
            ' set bjects
            '-----------------------------------------------------------------------------------
            If mvarSelectedItem.GetType Is GetType(Measure) Then
                ' Only the exact Measure type enables designer parameter here. The Member, Level,
                ' TimeMember and RangeMember branches enable it again below, and every other type
                ' leaves it visible but disabled.
                Me.MenuDesignerParameter.Enabled = True
            Else
                Me.MenuDesignerParameter.Enabled = False
            End If
            '-----------------------------------------------------------------------------
            If (Not MenuItemDimFunctions Is Nothing AndAlso MenuItemDimFunctions.DropDownItems.Count > 0) Then
                ' Dimension functions are enabled only when the item exists and already has sub
                ' items, so an empty submenu is not offered. This runs before the type-specific
                ' Select, and nothing in the Select changes it.
                MenuItemDimFunctions.Enabled = True
            Else
                MenuItemDimFunctions.Enabled = False
            End If
            '-----------------------------------------------------------------------------
            '-----------------------------------------------------------------------------------
            If True Then
                ' If True always enters this block. blnCase is the value that each Case expression
                ' below is compared with, so the Select acts as a chain of exact type tests.
                Dim blnCase As Boolean = True
                ' Select Case on True runs the first Case whose expression is True. GetType Is
                ' GetType matches the exact runtime type only, so an instance of a derived class
                ' falls through every Case. When two Cases name the same type, the first one wins.
                Select Case blnCase
                    ' A Member on a time dimension first gets the time submenu, built from its
                    ' hierarchy and level. Every Member, time or not, then runs the
                    ' member-function reset, extended properties, both create routines, designer
                    ' parameter, find and the inner-function step.
                    Case (mvarSelectedItem.GetType Is GetType(Member))
                        '-----------------------------------------------------------------------------
                        Dim mbr As Member = mvarSelectedItem
                        If mbr.Dimension.IsTimeDimension Then
                            '-------------------------------------------------------------------------------
                            PrepareTimeMenus()
                            '-------------------------------------------------------------------------------
                            PreparePeriodsToDateMenus(mbr.Heirarchy)
                            '-------------------------------------------------------------------------------
                            MenuTimeFunction_Sep.Visible = True
                            ' These three are enabled before TimeFunctionsAllMenuIsFalse is called
                            ' in both paths below. The level-specific items are enabled after that
                            ' call, so the level choices are applied last.
                            MenuTimeFunction_ParallelPeriod.Enabled = True
                            MenuTimeFunction_PeriodToDate.Enabled = True
                            MenuTimeFunction_LastPeriods.Enabled = True

                            ' A member whose unique name starts with StrToMember, compared
                            ' case-sensitively, gets only the TimeFunctionsAllMenuIsFalse call and
                            ' no level-specific items.
                            If mbr.UniqueName.StartsWith("StrToMember") Then
                                TimeFunctionsAllMenuIsFalse()
                            Else
                                ' all disabled
                                TimeFunctionsAllMenuIsFalse()
                                ' The level sub type picks which this/last pair is offered. Date
                                ' calculation is offered for years, half years, months, days and
                                ' any other level, but not for quarters or weeks.
                                Select Case mbr.Level.SubType
                                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.TimeYears
                                        '--------------------------------------------------------------------------------
                                        ' last,this
                                        MenuTimeFunction_ThisYear.Enabled = True
                                        MenuTimeFunction_LastYear.Enabled = True
                                        MenuTimeFunction_DateCalculate.Enabled = True
                                    ' A half-year level gets date calculation, but neither a this
                                    ' item nor a last item.
                                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.TimeHalfYears
                                        MenuTimeFunction_DateCalculate.Enabled = True
                                    ' Quarters and weeks each get their own this/last pair and no
                                    ' date calculation.
                                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.TimeQuarters
                                        '--------------------------------------------------------------------------------
                                        ' last,this
                                        MenuTimeFunction_ThisQuarter.Enabled = True
                                        MenuTimeFunction_LastQuarter.Enabled = True
                                        '--------------------------------------------------------------------------------
                                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.TimeMonths
                                        '--------------------------------------------------------------------------------
                                        ' last,this
                                        MenuTimeFunction_ThisMonth.Enabled = True
                                        MenuTimeFunction_LastMonth.Enabled = True
                                        MenuTimeFunction_DateCalculate.Enabled = True
                                    Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.TimeWeeks
                                        '--------------------------------------------------------------------------------
                                        ' last,this
                                        MenuTimeFunction_ThisWeek.Enabled = True
                                        MenuTimeFunction_LastWeek.Enabled = True
									' Days use today and yesterday as their this/last pair, plus
									' date calculation.
									Case GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelTypeEnum.TimeDays
                                        MenuTimeFunction_Today.Enabled = True
                                        MenuTimeFunction_Yesterday.Enabled = True
                                        MenuTimeFunction_DateCalculate.Enabled = True
                                    ' A level type not listed above, such as a generic level,
                                    ' offers every this/last item and date calculation.
                                    Case Else
                                        '--------------------------------------------------------------------------------
                                        ' last,this
                                        MenuTimeFunction_Today.Enabled = True
                                        MenuTimeFunction_Yesterday.Enabled = True
                                        MenuTimeFunction_LastWeek.Enabled = True
                                        MenuTimeFunction_LastMonth.Enabled = True
                                        MenuTimeFunction_LastQuarter.Enabled = True
                                        MenuTimeFunction_LastYear.Enabled = True
                                        MenuTimeFunction_ThisWeek.Enabled = True
                                        MenuTimeFunction_ThisMonth.Enabled = True
                                        MenuTimeFunction_ThisQuarter.Enabled = True
                                        MenuTimeFunction_ThisYear.Enabled = True
                                        MenuTimeFunction_DateCalculate.Enabled = True
                                End Select
                            End If
                            ' prepare parallel periods here
                            '-------------------------------------------------------------------------------
                            If mbr.Heirarchy.IsTimeHierarchy Then PrepareParallelMemberMenu(Me.MenuTimeFunction, mbr)
                            '-------------------------------------------------------------------------------
                            MenuTimeFunction.Visible = True
                        End If
                        '-----------------------------------------------------------------------------

                        MenuMemberFunction_Sep.Visible = False
                        ' Member functions are reset before PrepareExtendedPropertiesMenu, which
                        ' receives the same menu item.
                        MenuMemberFunctions.Enabled = False
                        MenuMemberFunctions.Visible = False
                        '-----------------------------------------------------------------------------
                        Me.PrepareExtendedPropertiesMenu(mbr, MenuMemberFunctions)
                        ' MenuCreateSetEnable is also called again after the Select for every type
                        ' except NamedSet and Measure, so a Member passes through it twice on each
                        ' press.
                        Me.MenuCreateSetEnable()
                        Me.MenuCreateEnable()

                        ' Designer parameter was already made visible before the Select. Here it
                        ' is enabled for Member, replacing the False that the Measure check set.
                        MenuDesignerParameter.Visible = True
                        MenuDesignerParameter.Enabled = True
                        MenuFind.Enabled = True
                        ' set bjects
                        '-----------------------------------------------------------------------------------
                        If Not MenuInnerFunctions Is Nothing AndAlso Not MenuInnerFunction_Sep Is Nothing Then
                            ' When either inner-function item is missing, this step is skipped and
                            ' Tag keeps the Nothing set at the top of the press. The same
                            ' four-line step recurs in most branches, each time tagging the entry
                            ' of its own type.
                            MenuInnerFunctions.Enabled = True
                            MenuInnerFunctions.Visible = True
                            MenuInnerFunction_Sep.Visible = True
                            ' Tag carries the entry that the inner-functions submenu acts on. It
                            ' is set only in branches that show the submenu.
                            MenuInnerFunctions.Tag = mbr
                        End If
                    ' A plain Level also gets the aggregate enable routine, which the Member
                    ' branch does not call.
                    Case (mvarSelectedItem.GetType Is GetType(Level))
                        '-----------------------------------------------------------------------------
                        Dim ob As Level = mvarSelectedItem
                        ' set bjects
                        '-----------------------------------------------------------------------------------
                        If Not MenuInnerFunctions Is Nothing AndAlso Not MenuInnerFunction_Sep Is Nothing Then
                            MenuInnerFunctions.Enabled = True
                            MenuInnerFunctions.Visible = True
                            MenuInnerFunction_Sep.Visible = True
                            MenuInnerFunctions.Tag = ob
                        End If
                        ' prepare inner functions 
                        '-----------------------------------------------------------------------------
                        Me.MenuCreateSetEnable()
                        Me.MenuCreateEnable()
                        Me.MenuAggregateEnable()
                        '-----------------------------------------------------------------------------
                        '-----------------------------------------------------------------------------
                        MenuDesignerParameter.Visible = True
                        MenuDesignerParameter.Enabled = True
                        MenuFind.Enabled = True

                    ' A named set with two or more hierarchies gets only the use-as-with step, and
                    ' skips inner functions, the time menus and the create and aggregate routines.
                    ' The general step after the Select also skips MenuCreateSetEnable for every
                    ' named set.
                    Case (mvarSelectedItem.GetType Is GetType(NamedSet))
                        '-----------------------------------------------------------------------------
                        Dim nst As NamedSet = mvarSelectedItem
                        ' include use as with in menus
                        '----------------------------------------------------------------------------------------
                        MenuUseAsWith.Visible = True
                        If nst.IsVisible Then
                            MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH
                        Else
                            MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH_NOT
                        End If
                        '-----------------------------------------------------------------------------
                        If nst.Heirarchies.Count < 2 Then
                            ' set objects
                            '-----------------------------------------------------------------------------------
                            If Not MenuInnerFunctions Is Nothing AndAlso Not MenuInnerFunction_Sep Is Nothing Then
                                MenuInnerFunctions.Enabled = True
                                MenuInnerFunctions.Visible = True
                                MenuInnerFunction_Sep.Visible = True
                                MenuInnerFunctions.Tag = nst
                            End If
                            ' time calculations and parallel time
                            '-------------------------------------------------------------------------------
                            Dim boolHasTime As Boolean = False
                            ' The set's dimension is found among the cube dimensions by unique
                            ' name, compared case-insensitively. The loop stops at the first
                            ' match, and boolHasTime stays False when no name matches.
                            For Each dimns As Dimension In Me.Cube.Dimensions
                                ' Only nst.Heirarchy is examined. This branch runs only for sets
                                ' with fewer than two hierarchies.
                                If dimns.UniqueName.ToUpper = nst.Heirarchy.Dimension.UniqueName.ToUpper Then
                                    If dimns.IsTimeDimension Then
                                        boolHasTime = True
                                    End If
                                    Exit For
                                End If
                            Next
                            ' The time submenu is built only when the matched cube dimension is a
                            ' time dimension. Unlike the Member branch, no level-based this/last
                            ' items are enabled here, and neither TimeFunctionsAllMenuIsFalse nor
                            ' PrepareParallelMemberMenu is called.
                            If boolHasTime Then
                                '-------------------------------------------------------------------------------
                                PrepareTimeMenus()
                                '-------------------------------------------------------------------------------
                                PreparePeriodsToDateMenus(nst.Heirarchy)
                                '-------------------------------------------------------------------------------
                                MenuTimeFunction_Sep.Visible = True
                                MenuTimeFunction_ParallelPeriod.Enabled = True
                                MenuTimeFunction_PeriodToDate.Enabled = True
                                MenuTimeFunction_LastPeriods.Enabled = True
                                MenuTimeFunction.Visible = True
                            End If
                            ' prepare inner functions 
                            '-----------------------------------------------------------------------------
                            Me.MenuCreateSetEnable()
                            Me.MenuCreateEnable()
                            Me.MenuAggregateEnable()
                        Else
                            ' no extended properties here
                        End If

                    ' A LocalCalculatedSet gets use as with, inner functions and the create and
                    ' aggregate routines, with no hierarchy-count test and no time menus.
                    Case (mvarSelectedItem.GetType Is GetType(LocalCalculatedSet))
                        '-----------------------------------------------------------------------------
                        Dim nst As LocalCalculatedSet = mvarSelectedItem
                        ' include use as with in menus
                        '----------------------------------------------------------------------------------------
                        MenuUseAsWith.Visible = True
                        If nst.IsVisible Then
                            MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH
                        Else
                            MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH_NOT
                        End If
                        '---------------------------------------------------------------------------------
                        ' set objects
                        '-----------------------------------------------------------------------------------
                        If Not MenuInnerFunctions Is Nothing AndAlso Not MenuInnerFunction_Sep Is Nothing Then
                            MenuInnerFunctions.Enabled = True
                            MenuInnerFunctions.Visible = True
                            MenuInnerFunction_Sep.Visible = True
                            MenuInnerFunctions.Tag = nst
                        End If

                        ' prepare inner functions 
                        '-----------------------------------------------------------------------------
                        Me.MenuCreateSetEnable()
                        Me.MenuCreateEnable()
                        Me.MenuAggregateEnable()
                    ' CPLevel is matched apart from Level because the type test is exact. Unlike
                    ' Level, it gets find but leaves designer parameter disabled.
                    Case (mvarSelectedItem.GetType Is GetType(CPLevel))
                        '-----------------------------------------------------------------------------
                        Dim ob As CPLevel = mvarSelectedItem
                        ' set bjects
                        '-----------------------------------------------------------------------------------
                        If Not MenuInnerFunctions Is Nothing AndAlso Not MenuInnerFunction_Sep Is Nothing Then
                            MenuInnerFunctions.Enabled = True
                            MenuInnerFunctions.Visible = True
                            MenuInnerFunction_Sep.Visible = True
                            MenuInnerFunctions.Tag = ob
                        End If
                        ' prepare inner functions 
                        '-----------------------------------------------------------------------------
                        Me.MenuCreateSetEnable()
                        Me.MenuCreateEnable()
                        Me.MenuAggregateEnable()
                        '-----------------------------------------------------------------------------
                        MenuFind.Enabled = True
                    ' A CPMember is a designer-built member. Its CPMemberOption drives most of the
                    ' choices below.
                    Case (mvarSelectedItem.GetType Is GetType(CPMember))
                        '-----------------------------------------------------------------------------
                        Dim dTimeMember As Boolean
                        ' dTimeMember starts False on every press and turns True only through the
                        ' Parent test below. Together with IsTimeFunction, it then chooses between
                        ' the two time paths.
                        Dim mbr As CPMember = mvarSelectedItem
                        ' check if time member
                        '----------------------------------------------------------------------------------------------------------------------------------------------------
                        dTimeMember = False
                        ' include use as with in menus
                        '----------------------------------------------------------------------------------------
                        MenuUseAsWith.Visible = True
                        If CType(mvarSelectedItem, CPMember).IsVisible Then
                            MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH
                        Else
                            MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH_NOT
                        End If
                        '----------------------------------------------------------------------------------------------------------------------------------------------------
                        If Not mbr.Parent Is Nothing AndAlso mbr.Parent.Dimension.IsTimeDimension Then
                            ' A member with no Parent is not treated as a time member here, even
                            ' on a time hierarchy. It goes to the Else path, which may call
                            ' ExtractTimeMember but builds the time menus only when a Parent on a
                            ' time dimension exists.
                            dTimeMember = True
                        End If
                        ' perform time member extraction if necesary
                        '----------------------------------------------------------------------------------------------------------------------------------------------------
                        If dTimeMember AndAlso mbr.IsTimeFunction Then
                            ' ExtractTimeMember is called only while TimeMember is Nothing, so if
                            ' it leaves TimeMember set, later presses on the same entry skip the
                            ' call. The time menus are built only when both TimeMember and
                            ' TimeMember_Member are then present.
                            If mbr.TimeMember Is Nothing Then mbr.ExtractTimeMember()
                            ' build menus designed for time functions
                            '----------------------------------------------------------------------------------------------------------------------------------------------------
                            If Not mbr.TimeMember Is Nothing AndAlso Not mbr.TimeMember_Member Is Nothing Then
                                '-------------------------------------------------------------------------------
                                PrepareTimeMenus()

                                '-------------------------------------------------------------------------------
                                PreparePeriodsToDateMenus(mbr.TimeMember_Member.Heirarchy)
                                '-------------------------------------------------------------------------------
                                MenuTimeFunction_Sep.Visible = True
                                ' Unlike the Else path, this path does not enable parallel period.
                                ' It enables period to date and, depending on the option, last
                                ' periods.
                                MenuTimeFunction_PeriodToDate.Enabled = True

                                ' Last periods is offered unless the member already is a
                                ' last-period member.
                                If mbr.CPMemberOption = CPMember.CPOption.LastPeriod Then
                                    MenuTimeFunction_LastPeriods.Enabled = False
                                Else
                                    MenuTimeFunction_LastPeriods.Enabled = True
                                End If
                                '----------------------------------------------------------------------------------------------------------------------------------------------------
                                If Not mbr.ParentCPMember Is Nothing Then
                                    Dim mbrCP As CPMember = Nothing
                                    Dim boolHaspds As Boolean = False
                                    Try
                                        mbrCP = mbr.ParentCPMember
                                        '-----------------------------------------------------------------------
                                        Do While Not mbrCP Is Nothing
                                            ' This walks up the ParentCPMember chain. It stops at
                                            ' the first ancestor whose option is
                                            ' PeriodsToDateFunction, or at the top of the chain.
                                            ' An exception during the walk is discarded.
                                            If Not mbrCP Is Nothing AndAlso mbrCP.CPMemberOption = CPMember.CPOption.PeriodsToDateFunction Then
                                                boolHaspds = True
                                                Exit Do
                                            Else
                                                If Not mbrCP.ParentCPMember Is Nothing Then
                                                    mbrCP = mbrCP.ParentCPMember
                                                Else
                                                    Exit Do
                                                End If
                                            End If
                                        Loop
                                    Catch exc As Exception
                                    End Try
                                    ' nothing to do for periods to date
                                    '----------------------------------------------------------------------------------------------------------------------------------------------------
                                    TimeFunctionsAllMenuIsFalse()
                                Else
                                    ' nothing to do
                                End If
                                ' all set, then prepare visibility
                                '----------------------------------------------------------------------------------------------------------------------------------------------------
                                MenuTimeFunction.Visible = True
                            End If
                        Else
                            ' check if has time dimension
                            '----------------------------------------------------------------------------------------------------------------------------------------------------
                            If mbr.TimeMember Is Nothing AndAlso mbr.Heirarchy.IsTimeHierarchy Then
                                mbr.ExtractTimeMember()
                            End If
                            ' build menus designed for time functions
                            '----------------------------------------------------------------------------------------------------------------------------------------------------
                            If Not mbr.TimeMember Is Nothing AndAlso Not mbr.TimeMember_Member Is Nothing AndAlso Not mbr.Parent Is Nothing AndAlso mbr.Parent.Dimension.IsTimeDimension Then
                                '-------------------------------------------------------------------------------
                                PrepareTimeMenus()

                                '-------------------------------------------------------------------------------
                                PreparePeriodsToDateMenus(mbr.TimeMember_Member.Heirarchy)
                                '-------------------------------------------------------------------------------
                                MenuTimeFunction_Sep.Visible = True
                                MenuTimeFunction_ParallelPeriod.Enabled = True
                                MenuTimeFunction_PeriodToDate.Enabled = True
                                ' Both last-period and all-periods members lose the last periods
                                ' item.
                                If mbr.CPMemberOption = CPMember.CPOption.LastPeriod Or mbr.CPMemberOption = CPMember.CPOption.AllPeriods Then
                                    MenuTimeFunction_LastPeriods.Enabled = False
                                Else
                                    MenuTimeFunction_LastPeriods.Enabled = True
                                End If
                                '----------------------------------------------------------------------------------------------------------------------------------------------------
                                If Not mbr.ParentCPMember Is Nothing Then
                                    TimeFunctionsAllMenuIsFalse()
                                Else
                                    ' nothing to do for periods to date
                                    '----------------------------------------------------------------------------------------------------------------------------------------------------
                                    TimeFunctionsAllMenuIsFalse()
                                End If
                                ' all set, then prepare visibility
                                '----------------------------------------------------------------------------------------------------------------------------------------------------
                                MenuTimeFunction.Visible = True
                            End If
                        End If
                        ' This runs after whichever time branch ran, including none, so every
                        ' CPMember passes through it once more at this point.
                        TimeFunctionsAllMenuIsFalse()
                        ' extended properties here
                        '---------------------------------------------------------------------------------------
                        Me.PrepareExtendedPropertiesMenu(mbr, MenuMemberFunctions)
                        ' inner functions here
                        '----------------------------------------------------------------------------------------
                        '-----------------------------------------------------------------------------------
                        If Not MenuInnerFunctions Is Nothing AndAlso Not MenuInnerFunction_Sep Is Nothing Then
                            ' When both inner-function items exist, every CPMember shows the
                            ' submenu and tags it with this member. The option tests below may
                            ' repeat this step and may hide the separator again.
                            MenuInnerFunctions.Enabled = True
                            MenuInnerFunctions.Visible = True
                            MenuInnerFunction_Sep.Visible = True
                            MenuInnerFunctions.Tag = mbr
                        End If
                        ' time functions disable
                        '-----------------------------------------------------------------------------------
                        If mbr.CPMemberOption = CPMember.CPOption.MemberFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.ValueFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.PropertiesFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.SetFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.DimensionPropertiesFunction _
                        Then
                            ' set bjects
                            '-----------------------------------------------------------------------------------
                            If Not MenuInnerFunctions Is Nothing AndAlso Not MenuInnerFunction_Sep Is Nothing Then
                                MenuInnerFunctions.Enabled = True
                                MenuInnerFunctions.Visible = True
                                MenuInnerFunction_Sep.Visible = True
                                MenuInnerFunctions.Tag = mbr
                            End If
                            ' time calculations and parallel time
                            '-------------------------------------------------------------------------------
                            If mbr.Heirarchy.IsTimeHierarchy Then PrepareParallelMemberMenu(Me.MenuTimeFunction, mbr)
                        Else
                            ' Options outside the five listed above get ParallelMemberMenuDisable
                            ' on the time submenu instead. For the listed options, the parallel
                            ' menu is prepared only when the member's hierarchy is a time
                            ' hierarchy.
                            ParallelMemberMenuDisable(Me.MenuTimeFunction)
                        End If
                        ' disable cross if has no time 
                        '-----------------------------------------------------------------------------------
                        If mbr.CPMemberOption = CPMember.CPOption.LastPeriod _
                        Or mbr.CPMemberOption = CPMember.CPOption.MeasuresMember _
                        Or mbr.CPMemberOption = CPMember.CPOption.InnerValueFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.ListFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.RangeFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.CalculatedFilteredMember _
                        Or mbr.CPMemberOption = CPMember.CPOption.NamedSetMember _
                        Then

                            ' set bjects
                            '-----------------------------------------------------------------------------------
                            If Not MenuInnerFunctions Is Nothing AndAlso Not MenuInnerFunction_Sep Is Nothing Then
                                MenuInnerFunctions.Enabled = True
                                MenuInnerFunctions.Visible = True
                                MenuInnerFunction_Sep.Visible = True
                                MenuInnerFunctions.Tag = mbr
                            End If
                            ' disable members other than members
                            '-----------------------------------------------------------------------------------
                            If Not Me.MenuMemberFunctions Is Nothing Then
                                MenuMemberFunctions.Enabled = False
                                MenuMemberFunctions.Visible = False
                                If Not MenuInnerFunction_Sep Is Nothing Then
                                    ' The separator was shown a few lines above and is hidden
                                    ' again here. The later assignment wins, so these options show
                                    ' inner functions without that separator.
                                    MenuInnerFunction_Sep.Visible = False
                                End If
                                MenuMemberFunctions.Tag = mbr
                            End If
                            ' disable time members elements
                            '-----------------------------------------------------------------------------------
                            If Not MenuTimeFunction Is Nothing Then
                                ' The test is on MenuTimeFunction, but the three assignments are
                                ' on its sub items, so those sub items must exist whenever the
                                ' submenu does.
                                MenuTimeFunction_LastPeriods.Enabled = False
                                MenuTimeFunction_PeriodToDate.Enabled = False
                                MenuTimeFunction_ParallelPeriod.Enabled = False
                            End If
                        End If

                        ' Exceptions in this block are discarded here and never reach the logger
                        ' at the end of the method. The rest of the block is skipped, but the
                        ' use-as-with and member-function steps after it still run.
                        Try
                            Me.MenuCreateSetEnable()
                            Me.MenuCreateEnable()

                            ' The aggregate separator and item are created on first need and
                            ' appended to the end of PopupMenu. Later presses reuse the same
                            ' objects. The separator is added first so it sits directly above the
                            ' item.
                            If MenuAggregate_Sep Is Nothing Then
                                MenuAggregate_Sep = New System.Windows.Forms.ToolStripSeparator
                                Me.PopupMenu.Items.Add(MenuAggregate_Sep)
                            End If

                            If MenuAggregate Is Nothing Then
                                ' Image index 57 of ImageList16Olap is used for the aggregate item
                                ' here and in every other place this handler creates it.
                                MenuAggregate = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_AGGREGATE, ImageList16Olap.Images(57))
                                Me.PopupMenu.Items.Add(MenuAggregate)
                            End If
                            ' Visible is set True for every CPMember that reaches this line, so
                            ' the aggregate item appears for all options and only Enabled depends
                            ' on the option. An exception earlier in the Try skips this, and the
                            ' item stays hidden from the reset.
                            MenuAggregate_Sep.Visible = True
                            MenuAggregate.Visible = True
                            ' With a time-dimension TimeMember, aggregate is offered only for
                            ' last-period, all-periods and periods-to-date members. Those three
                            ' options also lose last periods and period to date.
                            If Not mbr.TimeMember Is Nothing AndAlso mbr.TimeMember.Dimension.IsTimeDimension Then

                                ' For example, an AllPeriods member with a time-dimension
                                ' TimeMember gets aggregate enabled and, through the Checked line
                                ' below, ticked. A Tuple member with such a TimeMember gets
                                ' aggregate disabled and unticked.
                                If mbr.CPMemberOption = CPMember.CPOption.LastPeriod Or mbr.CPMemberOption = CPMember.CPOption.AllPeriods Or mbr.CPMemberOption = CPMember.CPOption.PeriodsToDateFunction Then
                                    MenuAggregate.Enabled = True

                                    MenuTimeFunction_LastPeriods.Enabled = False
                                    MenuTimeFunction_PeriodToDate.Enabled = False
                                    ' A last-period member directly under a periods-to-date parent
                                    ' also loses parallel period.
                                    If mbr.CPMemberOption = CPMember.CPOption.LastPeriod AndAlso Not mbr.ParentCPMember Is Nothing AndAlso mbr.ParentCPMember.CPMemberOption = CPMember.CPOption.PeriodsToDateFunction Then
                                        MenuTimeFunction_ParallelPeriod.Enabled = False
                                    End If
                                Else
                                    MenuAggregate.Enabled = False
                                End If
                            Else
                                ' Without a time member, these function options get the aggregate
                                ' enable routine. Any other option gets aggregate disabled and the
                                ' create menu enabled again.
                                If mbr.CPMemberOption = CPMember.CPOption.MemberFunction _
                                Or mbr.CPMemberOption = CPMember.CPOption.InnerValueFunction _
                                Or mbr.CPMemberOption = CPMember.CPOption.PropertiesFunction _
                                Or mbr.CPMemberOption = CPMember.CPOption.DimensionPropertiesFunction _
                                Or mbr.CPMemberOption = CPMember.CPOption.ValueFunction _
                                Or mbr.CPMemberOption = CPMember.CPOption.ListFunction _
                                Or mbr.CPMemberOption = CPMember.CPOption.RangeFunction _
                                Or mbr.CPMemberOption = CPMember.CPOption.NamedSetMember Then
                                    Me.MenuAggregateEnable()
                                Else
                                    ' MenuCreateEnable already ran at the start of this Try.
                                    ' Options that reach this branch call it a second time, after
                                    ' aggregate is disabled.
                                    MenuAggregate.Enabled = False
                                    Me.MenuCreateEnable()
                                End If
                            End If
                            ' CAMBIO EN MEMBER FUNCTIONS POR PARALELOS POR DICCIONARII
                            '---------------------------------------------------------------------------------------------------------------------------------------------
                            If Not MenuMemberFunctions Is Nothing AndAlso mbr.CPMemberOption = CPMember.CPOption.DictionaryFunction _
                            Or mbr.CPMemberOption = CPMember.CPOption.SetFunction Then
                                MenuMemberFunctions.Enabled = False
                                MenuMemberFunctions.Visible = False
                                If Not MenuInnerFunction_Sep Is Nothing Then MenuInnerFunction_Sep.Visible = False
                                MenuMemberFunctions.Tag = mbr
                            End If
                            ' CAMBIO DE ORDEN DE TUPLA
                            '---------------------------------------------------------------------------------------------------------------------------------------------
                            If mbr.CPMemberOption = CPMember.CPOption.Tuple Then
                                ' The reorder-tuple item is shown only for Tuple members, and only
                                ' when it exists. Every press hides it at the top, so selecting
                                ' another entry hides it again.
                                If Not MenuReorderTuple Is Nothing Then
                                    MenuReorderTuple.Enabled = True
                                    MenuReorderTuple.Visible = True
                                End If
                                If Not MenuMemberFunctions Is Nothing Then
                                    MenuMemberFunctions.Enabled = False
                                    MenuMemberFunctions.Visible = False
                                    If Not MenuInnerFunction_Sep Is Nothing Then MenuInnerFunction_Sep.Visible = False
                                    MenuMemberFunctions.Tag = mbr
                                End If
                            End If
                            ' Checked follows AllPeriods even when the item is disabled, so the
                            ' tick shows the current option.
                            MenuAggregate.Checked = mbr.CPMemberOption = CPMember.CPOption.AllPeriods
                        Catch exc As Exception
                        End Try
                        ' This test is outside the Try above, so it runs even when that block
                        ' failed. Any listed option disables use as with, which the reset left
                        ' enabled. For example, a Top member shows use as with greyed out, while
                        ' an AllPeriods member keeps it enabled.
                        If mbr.CPMemberOption = CPMember.CPOption.Tuple _
                        Or mbr.CPMemberOption = CPMember.CPOption.ValueFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.RangeFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.ListFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.MemberFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.InnerValueFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.PropertiesFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.SetFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.DimensionPropertiesFunction _
                        Or mbr.CPMemberOption = CPMember.CPOption.LastPeriod _
                        Or mbr.CPMemberOption = CPMember.CPOption.Top _
                        Or mbr.CPMemberOption = CPMember.CPOption.Bottom _
                        Or mbr.CPMemberOption = CPMember.CPOption.Head _
                        Or mbr.CPMemberOption = CPMember.CPOption.Tail _
                        Or mbr.CPMemberOption = CPMember.CPOption.Cousin _
                        Or mbr.CPMemberOption = CPMember.CPOption.NamedSetMember _
                        Or mbr.CPMemberOption = CPMember.CPOption.Tuple Then
                            MenuUseAsWith.Enabled = False
                        End If
                        ' activate member functions if needed
                        '-------------------------------------------------------------------------------------------------------------
                        If (mbr.CPMemberOption = CPMember.CPOption.RelativeMemberPrevious _
                        Or mbr.CPMemberOption = CPMember.CPOption.RelativeMemberNext _
                        Or mbr.CPMemberOption = CPMember.CPOption.RelativeMemberLag _
                        Or mbr.CPMemberOption = CPMember.CPOption.DictionaryFunction AndAlso mbr.CPInnerFunction.FunctionName.ToLower = "item" _
                        Or mbr.CPMemberOption = CPMember.CPOption.Tuple _
                        Or mbr.CPMemberOption = CPMember.CPOption.CalculatedFilteredMember) Then
                            ' The condition above is reached for relative previous, next and lag
                            ' members, tuples, calculated filtered members, and dictionary members
                            ' whose inner function name is "item" in any letter case. AndAlso
                            ' binds tighter than Or, so CPInnerFunction.FunctionName is read only
                            ' when the option is DictionaryFunction.
                            MenuMemberFunctions.Enabled = True
                            MenuMemberFunctions.Visible = True
                        Else
                            ' Every other option leaves member functions disabled and hidden,
                            ' replacing any state set earlier in this branch, including by the
                            ' PrepareExtendedPropertiesMenu call.
                            MenuMemberFunctions.Enabled = False
                            MenuMemberFunctions.Visible = False
                        End If
                        ' Find is enabled for every CPMember. Designer parameter is not, so it
                        ' keeps the False set before the Select.
                        MenuFind.Enabled = True
                    ' A TimeMember always shows the time menu. Period to date is enabled first,
                    ' and the period lists below may disable it again.
                    Case (mvarSelectedItem.GetType Is GetType(TimeMember))
                        '-----------------------------------------------------------------------------
                        Dim tmbr As TimeMember = mvarSelectedItem
                        ' include use as with in menus
                        '----------------------------------------------------------------------------------------
                        MenuUseAsWith.Visible = True
                        If tmbr.IsVisible Then
                            MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH
                        Else
                            MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH_NOT
                        End If
                        ' move to building time functions
                        '-------------------------------------------------------------------------------
                        PrepareTimeMenus()
                        ' set time menus
                        '---------------------------------------------------------------------------------
                        MenuTimeFunction.Visible = True
                        MenuTimeFunction_Sep.Visible = True
                        MenuTimeFunction_PeriodToDate.Enabled = True
                        ' Last periods is never offered for a TimeMember.
                        MenuTimeFunction_LastPeriods.Enabled = False
                        ' time functions
                        '--------------------------------------------------------------------------------------
                        MenuCreateEnable()
                        '--------------------------------------------------------------------------------------
                        ' parallels and periods
                        '----------------------------------------------------------------------------------------
                        If tmbr.CPPeriodsToDates.Count > 0 AndAlso tmbr.CPParallelPeriods.Count > 0 Then
                            If tmbr.CPParallelPeriods.Count = 0 Then
                                ' prepare aggregate
                                '-----------------------------------------------------------------------------------
                                If MenuAggregate_Sep Is Nothing Then
                                    MenuAggregate_Sep = New System.Windows.Forms.ToolStripSeparator
                                    Me.PopupMenu.Items.Add(MenuAggregate_Sep)
                                End If

                                If MenuAggregate Is Nothing Then
                                    MenuAggregate = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_AGGREGATE, ImageList16Olap.Images(57))
                                    Me.PopupMenu.Items.Add(MenuAggregate)
                                End If
                                MenuAggregate_Sep.Visible = True
                                MenuAggregate.Visible = True
                                MenuAggregate.Enabled = True
                                MenuAggregate.Checked = tmbr.DefaultAction = CPParallelPeriod.CPOption.AllPeriods
                            Else
                                ' An entry with both periods-to-date and parallel periods keeps
                                ' parallel period. Period to date is disabled and its sub items
                                ' are cleared, so stale entries are not shown.
                                MenuTimeFunction_ParallelPeriod.Enabled = True
                                MenuTimeFunction_PeriodToDate.Enabled = False
                                If Not MenuTimeFunction_PeriodToDate Is Nothing AndAlso Not (MenuTimeFunction_PeriodToDate.DropDownItems Is Nothing) Then MenuTimeFunction_PeriodToDate.DropDownItems.Clear()
                            End If
                            TimeFunctionsAllMenuIsFalse()
                        Else
                            ' With no periods-to-date, existing parallel periods disable period to
                            ' date. Otherwise the period-to-date menu is built from the member's
                            ' hierarchy and its empty list.
                            If tmbr.CPPeriodsToDates.Count = 0 Then
                                If tmbr.CPParallelPeriods.Count > 0 Then
                                    MenuTimeFunction_PeriodToDate.Enabled = False
                                Else
                                    PreparePeriodsToDateMenus(CType(mvarSelectedItem, TimeMember).Member.Heirarchy, CType(mvarSelectedItem, TimeMember).CPPeriodsToDates)
                                End If
                            Else
                                If tmbr.CPPeriodsToDates.Count > 0 Then
                                    ' Reaching this call means the outer test failed with
                                    ' periods-to-date entries present, so the parallel-period list
                                    ' is empty here and the aggregate step below always runs. For
                                    ' example, 3 periods-to-date and 0 parallel periods lead here.
                                    ' Unlike the empty-list call above, this call also passes True
                                    ' as a third argument.
                                    PreparePeriodsToDateMenus(CType(mvarSelectedItem, TimeMember).Member.Heirarchy, CType(mvarSelectedItem, TimeMember).CPPeriodsToDates, True)
                                    ' With periods-to-date and no parallel periods, aggregate is
                                    ' offered. It is ticked when the default action is AllPeriods.
                                    If tmbr.CPParallelPeriods.Count = 0 Then
                                        ' prepare aggregate
                                        '-----------------------------------------------------------------------------------
                                        If MenuAggregate_Sep Is Nothing Then
                                            MenuAggregate_Sep = New System.Windows.Forms.ToolStripSeparator
                                            Me.PopupMenu.Items.Add(MenuAggregate_Sep)
                                        End If

                                        If MenuAggregate Is Nothing Then
                                            MenuAggregate = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_AGGREGATE, ImageList16Olap.Images(57))
                                            Me.PopupMenu.Items.Add(MenuAggregate)
                                        End If

                                        ' Parallel period is enabled here only when its item
                                        ' exists, so this path offers it together with the
                                        ' aggregate item.
                                        If Not MenuTimeFunction_ParallelPeriod Is Nothing Then MenuTimeFunction_ParallelPeriod.Enabled = True
                                        MenuAggregate_Sep.Visible = True
                                        MenuAggregate.Visible = True
                                        MenuAggregate.Enabled = True
                                        MenuAggregate.Checked = tmbr.DefaultAction = CPParallelPeriod.CPOption.AllPeriods
                                    End If
                                    TimeFunctionsAllMenuIsFalse()
                                End If
                            End If
                        End If
                        ' TimeFunctionsAllMenuIsFalse runs here for every TimeMember, after any
                        ' call inside the period branches, so this is the last call to it for this
                        ' entry type.
                        TimeFunctionsAllMenuIsFalse()

                        ' set bjects
                        '-----------------------------------------------------------------------------------
                        MenuDesignerParameter.Visible = True
                        ' A TimeMember gets designer parameter and find whatever its period lists
                        ' hold, replacing the False that the Measure check set for entries that
                        ' are not measures.
                        MenuDesignerParameter.Enabled = True
                        MenuFind.Enabled = True
                        ' Use as with is enabled only when exactly one of the two period lists has
                        ' entries and the default action is AllPeriods. For example, 0 parallel
                        ' periods, 2 periods-to-date and AllPeriods enable it, while 1 and 1
                        ' disable it.
                        If tmbr.CPParallelPeriods.Count = 0 AndAlso tmbr.CPPeriodsToDates.Count > 0 AndAlso tmbr.DefaultAction = CPParallelPeriod.CPOption.AllPeriods Then
                            MenuUseAsWith.Enabled = True
                        Else
                            If tmbr.CPParallelPeriods.Count > 0 AndAlso tmbr.CPPeriodsToDates.Count = 0 AndAlso tmbr.DefaultAction = CPParallelPeriod.CPOption.AllPeriods Then
                                MenuUseAsWith.Enabled = True
                            Else
                                MenuUseAsWith.Enabled = False
                            End If
                        End If
                        If Not MenuInnerFunctions Is Nothing AndAlso Not MenuInnerFunction_Sep Is Nothing Then
                            MenuInnerFunctions.Enabled = True
                            MenuInnerFunctions.Visible = True
                            MenuInnerFunction_Sep.Visible = True
                            MenuInnerFunctions.Tag = tmbr
                        End If
                    ' Time menus appear only when the range lies in a time dimension. Period to
                    ' date and last periods stay disabled even then.
                    Case (mvarSelectedItem.GetType Is GetType(RangeMember))
                        '-----------------------------------------------------------------------------
                        Dim rngmbr As RangeMember = mvarSelectedItem
                        ' add  time functions if time
                        '-------------------------------------------------------------------------------
                        If rngmbr.Dimension.IsTimeDimension Then
                            '-------------------------------------------------------------------------------
                            PrepareTimeMenus()
                            ' set time menus
                            '---------------------------------------------------------------------------------
                            MenuTimeFunction_Sep.Visible = True
                            MenuTimeFunction_ParallelPeriod.Enabled = True
                            MenuTimeFunction_PeriodToDate.Enabled = False
                            MenuTimeFunction_LastPeriods.Enabled = False
                            MenuTimeFunction.Visible = True
                        End If
                        '---------------------------------------------------------------------------------
                        ' time functions and parallels
                        '--------------------------------------------------------------------------------------
                        MenuCreateEnable()
                        ' Aggregate is offered only for a range with no parallel periods. The
                        ' Checked value set here decides the inner-function and use-as-with steps
                        ' just below.
                        If rngmbr.CPParallelPeriods.Count = 0 Then


                            ' aggregate parallel period
                            '-----------------------------------------------------------------------------------
                            If MenuAggregate_Sep Is Nothing Then
                                MenuAggregate_Sep = New System.Windows.Forms.ToolStripSeparator
                                Me.PopupMenu.Items.Add(MenuAggregate_Sep)
                            End If

                            If MenuAggregate Is Nothing Then
                                MenuAggregate = New System.Windows.Forms.ToolStripMenuItem(My.Resources.CubePlayerLocalization.POPUP_MENU_AGGREGATE, ImageList16Olap.Images(57))
                                Me.PopupMenu.Items.Add(MenuAggregate)
                            End If
                            MenuAggregate_Sep.Visible = True
                            MenuAggregate.Visible = True
                            MenuAggregate.Checked = rngmbr.DefaultAction = CPParallelPeriod.CPOption.AllPeriods
                            ' If the range does not aggregate all periods, inner functions stay
                            ' available and use as with is disabled. If it does, use as with is
                            ' enabled.
                            If Not MenuAggregate.Checked Then
                                ' This step tests only MenuInnerFunctions, not its separator. When
                                ' both items exist, the common step below also sets the separator
                                ' and Tag.
                                If Not MenuInnerFunctions Is Nothing Then
                                    MenuInnerFunctions.Visible = True
                                    MenuInnerFunctions.Enabled = True
                                End If
                                MenuUseAsWith.Enabled = False
                            Else
                                MenuUseAsWith.Enabled = True
                            End If
                            ' Aggregate is enabled after its Checked value has been read, so any
                            ' range with no parallel periods ends with aggregate enabled, ticked
                            ' or not. A range with parallel periods leaves aggregate hidden from
                            ' the reset.
                            MenuAggregate.Enabled = True
                        End If

                        ' all time functons down
                        '-----------------------------------------------------------------------------------------
                        TimeFunctionsAllMenuIsFalse()


                        ' set bjects
                        '-----------------------------------------------------------------------------------
                        If Not MenuInnerFunctions Is Nothing AndAlso Not MenuInnerFunction_Sep Is Nothing Then
                            ' This step runs after the Checked-dependent one above. When both
                            ' inner-function items exist, the submenu therefore ends visible,
                            ' enabled and tagged with the range, whether or not aggregate is
                            ' ticked.
                            MenuInnerFunctions.Enabled = True
                            MenuInnerFunctions.Visible = True
                            MenuInnerFunction_Sep.Visible = True
                            MenuInnerFunctions.Tag = rngmbr
                        End If
                        ' designer properties
                        '-----------------------------------------------------------------------------------
                        MenuDesignerParameter.Visible = True
                        MenuDesignerParameter.Enabled = True
                        MenuFind.Enabled = True
                        ' designer properties
                        '-----------------------------------------------------------------------------------
                        If rngmbr.CPParallelPeriods.Count = 0 AndAlso rngmbr.DefaultAction = CPParallelPeriod.CPOption.AllPeriods Then
                            ' Use as with is shown only for a range with no parallel periods whose
                            ' default action is AllPeriods; otherwise it stays hidden from the
                            ' reset. For example, 0 parallel periods with AllPeriods make it
                            ' visible and enabled, since Checked was True above, while 2 parallel
                            ' periods leave it hidden.
                            MenuUseAsWith.Visible = True
                            If rngmbr.IsVisible Then
                                MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH
                            Else
                                MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH_NOT
                            End If
                        End If
                    ' A LocalCalculatedMember gets only MenuCreateEnable here, so inner functions,
                    ' find, designer parameter and use as with keep the values set before the
                    ' Select. The general step below adds MenuCreateSetEnable.
                    Case (mvarSelectedItem.GetType Is GetType(LocalCalculatedMember))
                        '-----------------------------------------------------------------------------------
                        ' time functions and parallels
                        '--------------------------------------------------------------------------------------
                        MenuCreateEnable()
                    Case (mvarSelectedItem.GetType Is GetType(LocalCalculatedSet))
                        '-----------------------------------------------------------------------------------
                        ' time functions and parallels
                        '--------------------------------------------------------------------------------------
                        MenuCreateEnable()
                    ' Measures are handled before this Select, where their calculation and
                    ' template items are set.
                    Case (mvarSelectedItem.GetType Is GetType(Measure))
                        '-----------------------------------------------------------------------------------
                        ' nothing to do yet
                        '--------------------------------------------------------------------------------------
                    Case (mvarSelectedItem.GetType Is GetType(Heirarchy))
                        '-----------------------------------------------------------------------------
                        Dim hei As Heirarchy = mvarSelectedItem
                        ' set bjects
                        '-----------------------------------------------------------------------------------
                        If Not MenuInnerFunctions Is Nothing AndAlso Not MenuInnerFunction_Sep Is Nothing Then
                            ' A Heirarchy entry gets only the inner-functions submenu tagged with
                            ' it, and find and designer parameter stay disabled. The general step
                            ' below also calls MenuCreateSetEnable for it.
                            MenuInnerFunctions.Enabled = True
                            MenuInnerFunctions.Visible = True
                            MenuInnerFunction_Sep.Visible = True
                            MenuInnerFunctions.Tag = hei
                        End If
                End Select
            End If

            ' general settings
            '--------------------------------------------------------------------------------------
            If Not mvarSelectedItem.GetType Is GetType(NamedSet) AndAlso Not mvarSelectedItem.GetType Is GetType(Measure) Then MenuCreateSetEnable()
            ' The submenu images are assigned again on every press that gets this far.
            If Not MenuTimeFunction Is Nothing Then MenuTimeFunction.Image = ImageList16Olap.Images(53)
            ' Images are picked by index from two lists: ImageList16Olap for the time and member
            ' submenus, and ImageList16 for the inner-functions submenu. Index 53 therefore refers
            ' to a different list in each of its two uses.
            If Not MenuMemberFunctions Is Nothing Then MenuMemberFunctions.Image = ImageList16Olap.Images(36)
            If Not MenuInnerFunctions Is Nothing Then MenuInnerFunctions.Image = ImageList16.Images(53)

        Catch ex As Exception
            ' Any other exception in the handler is passed to Utility.E. The menus keep whatever
            ' state was set before the failure.
            GarroTix.Orion.Utility.E(ex)
        End Try
    End Sub
End Class
End Namespace
