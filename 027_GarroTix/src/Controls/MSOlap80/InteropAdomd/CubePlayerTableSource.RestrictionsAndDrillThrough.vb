' Applies edition and designer restrictions to the cube table's context menus, and turns action
' and drill-through menu clicks into property-change notifications. DefaultEditionSetup writes the
' QueryTableResult permission flags from the CPEdition1 code. SetTableMDXRestrictions calls it
' first and then copies those flags onto the Enabled and Visible states of each menu item that
' exists, so the flags are the state shared between the two steps.
' SetDesignerTableOperationRestrictions writes some of the same flags and menu items directly when
' IsItDesigner is set, so the final menu state depends on which of these methods runs last. The
' click handlers check the sender and its Tag, then pass the Action on through OnPropertyChanged.
#If UseExecutableQTR Then
Imports QueryTableResult
#End If
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Client
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.Solution
Imports Microsoft.AnalysisServices.AdomdClient

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle
    ''' <summary>
    ''' Acts only in designer mode; otherwise nothing changes. It clears the add-dimension, filter,
    ''' organize and add/remove-member flags, which SetTableMDXRestrictions later reads. It also
    ''' sets menu states directly. SetTableMDXRestrictions re-enables menuCopySpecial and
    ''' MenuPasteMember and resets menuFilter from bRemove_QTR, so those menu settings hold only if
    ''' this method runs after it.
    ''' </summary>
    Private Sub SetDesignerTableOperationRestrictions()
        If IsItDesigner = True Then
            QueryTableResult.bAddDimension_QTR = False
            QueryTableResult.bFilter_QTR = False
            QueryTableResult.bOrganizeMembers_QTR = False
            QueryTableResult.bAddRemoveMembers_QTR = False
            If Not (menuFilter Is Nothing) Then menuFilter.Enabled = True
            If Not (menuAddFilter Is Nothing) Then menuAddFilter.Enabled = False
            If Not (menuRemoveFilter Is Nothing) Then menuRemoveFilter.Enabled = False
            If Not (menuCopySpecial Is Nothing) Then menuCopySpecial.Enabled = False
            If Not (MenuPasteMember Is Nothing) Then MenuPasteMember.Enabled = False
            If Not (MenuReplaceDimension Is Nothing) Then MenuReplaceDimension.Enabled = False
            If Not (MenuReplaceDimensionOnly Is Nothing) Then MenuReplaceDimensionOnly.Enabled = False
            If Not (MenuPushDimensionToFilter Is Nothing) Then MenuPushDimensionToFilter.Enabled = True
            ' The cell and extended drill items are both disabled and hidden, not just greyed out.
            ' SetTableMDXRestrictions also hides the two cell items in designer mode, but there
            ' the extended items follow bDrillDown_QTR.
            If Not (menuDrillDownCell Is Nothing) Then
                menuDrillDownCell.Enabled = False
                menuDrillDownCell.Visible = False
            End If
            If Not (menuDrillDownLevelExtended Is Nothing) Then
                menuDrillDownLevelExtended.Enabled = False
                menuDrillDownLevelExtended.Visible = False
            End If
            If Not (menuDrillDownMemberExtended Is Nothing) Then
                menuDrillDownMemberExtended.Enabled = False
                menuDrillDownMemberExtended.Visible = False
            End If
            If Not (menuDrillUpCell Is Nothing) Then
                menuDrillUpCell.Enabled = False
                menuDrillUpCell.Visible = False
            End If
        End If
    End Sub
    Private Sub SetTableEditionRestrictions()

    End Sub
    ''' <summary>
    ''' Sets the QueryTableResult flags according to the edition code in CPEdition1. EE and PE
    ''' return at once, so their flags keep whatever values they already have. Any code other than
    ''' SE or DE falls through both branches and also leaves the flags untouched. Neither branch
    ''' touches bDrillDown_QTR or bDrillUp_QTR, so drill-down and drill-up availability never
    ''' depends on edition here.
    ''' </summary>
    Private Sub DefaultEditionSetup()
        If CPEdition1 = "EE" Then
            Exit Sub
        End If
        If CPEdition1 = "PE" Then
            Exit Sub
        End If
        ' SE turns off remove, isolate and move-to-axis and leaves filter and push-to-filter as
        ' they were; DE turns all five on. In both, drill-through is the one operation explicitly
        ' enabled. For example, under SE SetTableMDXRestrictions shows menuDrillThrough,
        ' menuRunAction and the popup Drill Through item, but disables MenuMoveToAnotherAxis and
        ' hides menuIsolate.
        If CPEdition1 = "SE" Then
            QueryTableResult.bAddDimension_QTR = False
            QueryTableResult.bRemoveDimension_QTR = False
            QueryTableResult.bRemove_QTR = False
            QueryTableResult.bIsolate_QTR = False
            QueryTableResult.bMoveToAxis_QTR = False
            QueryTableResult.bPushAndReplace_QTR = False
            QueryTableResult.bReplaceDimension_QTR = False
            QueryTableResult.bDrillThrough_QTR = True
            QueryTableResult.bOrganizeMembers_QTR = False
            QueryTableResult.bCreateMeasure_QTR = False
            QueryTableResult.bAddRemoveMembers_QTR = False
            QueryTableResult.bOther = False
            QueryTableResult.bAddFunction_QTR = False
            QueryTableResult.bShowMe_QTR = False
            QueryTableResult.bHowMany_QTR = False
        ElseIf CPEdition1 = "DE" Then
            QueryTableResult.bAddDimension_QTR = False
            QueryTableResult.bRemoveDimension_QTR = False
            QueryTableResult.bRemove_QTR = True
            QueryTableResult.bIsolate_QTR = True
            QueryTableResult.bFilter_QTR = True
            QueryTableResult.bPushToFilter_QTR = True
            QueryTableResult.bMoveToAxis_QTR = True
            QueryTableResult.bPushAndReplace_QTR = False
            QueryTableResult.bReplaceDimension_QTR = False
            QueryTableResult.bDrillThrough_QTR = True
            QueryTableResult.bOrganizeMembers_QTR = False
            QueryTableResult.bCreateMeasure_QTR = False
            QueryTableResult.bAddRemoveMembers_QTR = False
            QueryTableResult.bOther = False
            QueryTableResult.bAddFunction_QTR = False
            QueryTableResult.bShowMe_QTR = False
            QueryTableResult.bHowMany_QTR = False
        End If
    End Sub
    ''' <summary>
    ''' Maps the permission flags onto menu items. DefaultEditionSetup must run first because every
    ''' Enabled and Visible value below is read from flags it may change. Each optional menu item is
    ''' checked for Nothing and skipped if absent. The Menu_Before_* separators are set without a
    ''' check, so they must exist when this runs. The method ends by setting bRestrictionsFirstPass
    ''' to record that a full pass has been applied.
    ''' </summary>
    Private Sub SetTableMDXRestrictions()
        DefaultEditionSetup()
        If Not (MenuMoveToAnotherAxis Is Nothing) Then MenuMoveToAnotherAxis.Enabled = QueryTableResult.bMoveToAxis_QTR
        ' The popup remove-dimension entry is looked up by its item key REMOVE_DIMENSION; if no
        ' item has that key, the line is skipped.
        If Not (PopupMenu Is Nothing) AndAlso Not (PopupMenu.Items("REMOVE_DIMENSION") Is Nothing) Then PopupMenu.Items("REMOVE_DIMENSION").Enabled = QueryTableResult.bRemoveDimension_QTR
        If Not (menuIsolate Is Nothing) Then
            menuIsolate.Visible = QueryTableResult.bIsolate_QTR
            menuIsolate.Enabled = QueryTableResult.bIsolate_QTR
        End If
        If Not (menuAddDimension Is Nothing) Then
            menuAddDimension.Visible = QueryTableResult.bAddDimension_QTR
            menuAddDimension.Enabled = QueryTableResult.bAddDimension_QTR
        End If
        If Not (menuAddRemoveMembers Is Nothing) Then
            menuAddRemoveMembers.Enabled = QueryTableResult.bAddRemoveMembers_QTR
        End If
        If Not (menuCreateMeasure Is Nothing) Then
            menuCreateMeasure.Enabled = QueryTableResult.bCreateMeasure_QTR
        End If
        If Not (menuOrganizeMembers Is Nothing) Then
            menuOrganizeMembers.Enabled = QueryTableResult.bOrganizeMembers_QTR
        End If
        ' Copy-special and paste-member are made available here whatever the edition. This undoes
        ' the designer-mode disabling in SetDesignerTableOperationRestrictions if that ran
        ' earlier.
        If Not (menuCopySpecial Is Nothing) Then
            menuCopySpecial.Enabled = True
            menuCopySpecial.Visible = True
        End If
        If Not (MenuPasteMember Is Nothing) Then
            MenuPasteMember.Enabled = True
            MenuPasteMember.Visible = True
        End If
        ' MenuReplaceDimension follows the push-and-replace flag, while MenuReplaceDimensionOnly
        ' follows the plain replace-dimension flag.
        If Not (MenuReplaceDimension Is Nothing) Then MenuReplaceDimension.Enabled = QueryTableResult.bPushAndReplace_QTR
        If Not (MenuPushDimensionToFilter Is Nothing) Then MenuPushDimensionToFilter.Enabled = QueryTableResult.bPushToFilter_QTR
        If Not (MenuReplaceDimensionOnly Is Nothing) Then MenuReplaceDimensionOnly.Enabled = QueryTableResult.bReplaceDimension_QTR

        ' tempBool1 records whether the internal drill-down level menu has any sub-items. It
        ' starts True, so if menuInternalDrillDownLevel is Nothing, the member and set items
        ' depend only on bDrillDown_QTR. With bDrillDown_QTR True and zero level sub-items, the
        ' level, member and set items all stay visible but disabled.
        Dim tempBool1 As Boolean = True
        If Not (menuInternalDrillDownLevel Is Nothing) Then
            If Not (menuInternalDrillDownLevel.DropDown Is Nothing) AndAlso Not (menuInternalDrillDownLevel.DropDown Is Nothing) AndAlso menuInternalDrillDownLevel.DropDownItems.Count > 0 Then
                menuInternalDrillDownLevel.Enabled = QueryTableResult.bDrillDown_QTR
                menuInternalDrillDownLevel.Visible = QueryTableResult.bDrillDown_QTR
                tempBool1 = True
            Else
                menuInternalDrillDownLevel.Enabled = False
                menuInternalDrillDownLevel.Visible = QueryTableResult.bDrillDown_QTR
                tempBool1 = False
            End If
        End If
        If QueryTableResult.bDrillDown_QTR Then
            Menu_Before_DrillDown_separator.Visible = True
            Menu_Before_DrillExtended_separator.Visible = True
        Else
            Menu_Before_DrillDown_separator.Visible = False
            Menu_Before_DrillExtended_separator.Visible = False
        End If

        If Not (menuInternalDrillDownMember Is Nothing) Then
            menuInternalDrillDownMember.Enabled = QueryTableResult.bDrillDown_QTR AndAlso tempBool1
            menuInternalDrillDownMember.Visible = QueryTableResult.bDrillDown_QTR
        End If
        If Not (menuInternalDrillDownSet Is Nothing) Then
            menuInternalDrillDownSet.Enabled = QueryTableResult.bDrillDown_QTR AndAlso tempBool1
            menuInternalDrillDownSet.Visible = QueryTableResult.bDrillDown_QTR
        End If
        If Not (menuInternalDrillUpMember Is Nothing) Then
            menuInternalDrillUpMember.Enabled = QueryTableResult.bDrillUp_QTR
            menuInternalDrillUpMember.Visible = QueryTableResult.bDrillUp_QTR
        End If
        If Not (menuInternalDrillUpSet Is Nothing) Then
            menuInternalDrillUpSet.Enabled = QueryTableResult.bDrillUp_QTR
            menuInternalDrillUpSet.Visible = QueryTableResult.bDrillUp_QTR
        End If

        If QueryTableResult.bDrillUp_QTR Then
            Menu_Before_DrillUp_separator.Visible = True
        Else
            Menu_Before_DrillUp_separator.Visible = False
        End If

        ' In designer mode the cell drill-down item is hidden whatever the flag says; otherwise it
        ' follows bDrillDown_QTR.
        If Not (menuDrillDownCell Is Nothing) Then
            If IsItDesigner Then
                menuDrillDownCell.Enabled = False
                menuDrillDownCell.Visible = False
            Else
                menuDrillDownCell.Enabled = QueryTableResult.bDrillDown_QTR
                menuDrillDownCell.Visible = QueryTableResult.bDrillDown_QTR
            End If
        End If

        ' Same gating as tempBool1, but for the main menu, where the drop-down of menuDrillDownSet
        ' decides. If it has no items, menuDrillDownLevel and menuDrillDownMember are visible but
        ' disabled. The extended level and member items are not gated and follow bDrillDown_QTR
        ' alone.
        Dim tempBool As Boolean = True
        If Not (menuDrillDownSet Is Nothing) Then
            If Not (menuDrillDownSet.DropDown Is Nothing) AndAlso Not (menuDrillDownSet.DropDown Is Nothing) AndAlso menuDrillDownSet.DropDownItems.Count > 0 Then
                menuDrillDownSet.Enabled = QueryTableResult.bDrillDown_QTR
                menuDrillDownSet.Visible = QueryTableResult.bDrillDown_QTR
                tempBool = True
            Else
                menuDrillDownSet.Enabled = False
                menuDrillDownSet.Visible = QueryTableResult.bDrillDown_QTR
                tempBool = False
            End If
        End If
        If Not (menuDrillDownLevel Is Nothing) Then
            menuDrillDownLevel.Enabled = QueryTableResult.bDrillDown_QTR AndAlso tempBool
            menuDrillDownLevel.Visible = QueryTableResult.bDrillDown_QTR
        End If
        If Not (menuDrillDownLevelExtended Is Nothing) Then
            menuDrillDownLevelExtended.Enabled = QueryTableResult.bDrillDown_QTR
            menuDrillDownLevelExtended.Visible = QueryTableResult.bDrillDown_QTR
        End If
        If Not (menuDrillDownMember Is Nothing) Then
            menuDrillDownMember.Enabled = QueryTableResult.bDrillDown_QTR AndAlso tempBool
            menuDrillDownMember.Visible = QueryTableResult.bDrillDown_QTR
        End If
        If Not (menuDrillDownMemberExtended Is Nothing) Then
            menuDrillDownMemberExtended.Enabled = QueryTableResult.bDrillDown_QTR
            menuDrillDownMemberExtended.Visible = QueryTableResult.bDrillDown_QTR
        End If

        ' Mirrors the cell drill-down rule: hidden in designer mode, otherwise driven by
        ' bDrillUp_QTR. Unlike drill-down, none of the drill-up items are gated on drop-down
        ' contents.
        If Not (menuDrillUpCell Is Nothing) Then
            If IsItDesigner Then
                menuDrillUpCell.Enabled = False
                menuDrillUpCell.Visible = False
            Else
                menuDrillUpCell.Enabled = QueryTableResult.bDrillUp_QTR
                menuDrillUpCell.Visible = QueryTableResult.bDrillUp_QTR
            End If
        End If
        If Not (menuDrillUpSet Is Nothing) Then
            menuDrillUpSet.Enabled = QueryTableResult.bDrillUp_QTR
            menuDrillUpSet.Visible = QueryTableResult.bDrillUp_QTR
        End If
        If Not (menuDrillUpMember Is Nothing) Then
            menuDrillUpMember.Enabled = QueryTableResult.bDrillUp_QTR
            menuDrillUpMember.Visible = QueryTableResult.bDrillUp_QTR
        End If
        ' Drill-through, run-action and the popup entry keyed Drill Through... all share
        ' bDrillThrough_QTR, so an edition that disallows drill-through also hides actions.
        If Not (menuDrillThrough Is Nothing) Then
            menuDrillThrough.Enabled = QueryTableResult.bDrillThrough_QTR
            menuDrillThrough.Visible = QueryTableResult.bDrillThrough_QTR
        End If
        If Not (menuRunAction Is Nothing) Then
            menuRunAction.Enabled = QueryTableResult.bDrillThrough_QTR
            menuRunAction.Visible = QueryTableResult.bDrillThrough_QTR
        End If
        If Not (PopupMenu Is Nothing) AndAlso Not (PopupMenu.Items("Drill Through...") Is Nothing) Then
            PopupMenu.Items("Drill Through...").Enabled = QueryTableResult.bDrillThrough_QTR
            PopupMenu.Items("Drill Through...").Visible = QueryTableResult.bDrillThrough_QTR
        End If

        If QueryTableResult.bDrillThrough_QTR Then
            Menu_Before_DrillThrough_separator.Visible = True
        Else
            Menu_Before_DrillThrough_separator.Visible = False
        End If
        ' The exceptions menu is always enabled and shown, independent of edition and designer
        ' mode.
        If Not (MenuExceptions Is Nothing) Then
            MenuExceptions.Enabled = True
            MenuExceptions.Visible = True
        End If

        ' menuTableFilters is visible exactly when it is enabled, so a disallowed filter menu is
        ' hidden rather than greyed out.
        If Not (menuTableFilters Is Nothing) Then
            menuTableFilters.Enabled = QueryTableResult.bFilter_QTR
            If menuTableFilters.Enabled Then
                menuTableFilters.Visible = True
            Else
                menuTableFilters.Visible = False
            End If
        End If
        If Not (menuAddFilter Is Nothing) Then
            menuAddFilter.Enabled = QueryTableResult.bFilter_QTR
        End If
        If Not (menuRemoveFilter Is Nothing) Then
            menuRemoveFilter.Enabled = QueryTableResult.bFilter_QTR
        End If
        If (QueryTableResult.bFilter_QTR) Then
            Menu_Before_Filter_separator.Visible = True
        Else
            Menu_Before_Filter_separator.Visible = False
        End If
        ' menuFilter is driven by bRemove_QTR, not bFilter_QTR. Under DE both are True. Under SE
        ' bRemove_QTR is False, so the item is hidden, overriding the True set in designer mode.
        If Not (menuFilter Is Nothing) Then
            menuFilter.Visible = QueryTableResult.bRemove_QTR
            menuFilter.Enabled = QueryTableResult.bRemove_QTR
        End If
        bRestrictionsFirstPass = True
    End Sub
    ''' <summary>
    ''' Click handler for an action menu item. The sender must be exactly a ToolStripMenuItem, since
    ''' a derived menu item type fails the GetType comparison, and its Tag must be exactly an
    ''' Action; anything else returns silently. The Action is then raised as an OpenActionAction
    ''' property change for whatever listens to OnPropertyChanged.
    ''' </summary>
    Private Sub OnRunAction(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tempItem As ToolStripMenuItem
        If sender Is Nothing Then
            Exit Sub
        ElseIf Not (sender.GetType Is GetType(ToolStripMenuItem)) Then
            Exit Sub
        Else
            tempItem = CType(sender, ToolStripMenuItem)
        End If
        If tempItem Is Nothing Then
            Exit Sub
        End If
        If tempItem.Tag Is Nothing Then
            Exit Sub
        End If
        If Not tempItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action) Then
            Exit Sub
        End If
        OnPropertyChanged(PropertyEnum.OpenActionAction, tempItem.Tag)
    End Sub
    ''' <summary>
    ''' Drill-through click handler with the same sender and Tag checks as OnRunAction; it differs
    ''' only in raising PropertyEnum.DrillThrough.
    ''' </summary>
    Private Sub OnDrillThrough(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tempItem As ToolStripMenuItem
        If sender Is Nothing Then
            Exit Sub
        ElseIf Not (sender.GetType Is GetType(ToolStripMenuItem)) Then
            Exit Sub
        Else
            tempItem = CType(sender, ToolStripMenuItem)
        End If
        If tempItem Is Nothing Then
            Exit Sub
        End If
        If tempItem.Tag Is Nothing Then
            Exit Sub
        End If
        If Not tempItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action) Then
            Exit Sub
        End If
        OnPropertyChanged(PropertyEnum.DrillThrough, tempItem.Tag)
    End Sub
    ''' <summary>
    ''' Behaves the same as OnDrillThrough. It does not set IsDoubleClick on the Action, unlike
    ''' OnDrillThrough_doubleclick_1.
    ''' </summary>
    Private Sub OnDrillThrough_doubleclick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tempItem As ToolStripMenuItem
        If sender Is Nothing Then
            Exit Sub
        ElseIf Not (sender.GetType Is GetType(ToolStripMenuItem)) Then
            Exit Sub
        Else
            tempItem = CType(sender, ToolStripMenuItem)
        End If
        If tempItem Is Nothing Then
            Exit Sub
        End If
        If tempItem.Tag Is Nothing Then
            Exit Sub
        End If
        If Not tempItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action) Then
            Exit Sub
        End If
        OnPropertyChanged(PropertyEnum.DrillThrough, tempItem.Tag)
    End Sub
    ''' <summary>
    ''' Takes the Action directly instead of reading a menu Tag, so sender and e are ignored. It
    ''' marks the Action as a double-click before raising DrillThrough. The flag is set on the
    ''' passed object itself, so it remains set on that Action afterwards.
    ''' </summary>
    Private Sub OnDrillThrough_doubleclick_1(ByVal sender As Object, ByVal e As System.EventArgs, ByVal Act As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Action)
        If Act Is Nothing Then
            Exit Sub
        End If
        Act.IsDoubleClick = True
        OnPropertyChanged(PropertyEnum.DrillThrough, CObj(Act))
    End Sub


End Class
End Namespace
