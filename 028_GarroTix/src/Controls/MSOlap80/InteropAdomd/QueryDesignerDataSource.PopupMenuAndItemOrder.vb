' Builds the right-click menu for one axis list of a query designer, loads that axis's parser
' objects into the list, and reorders list items by moving them up or down or by dropping one item
' onto another. PreparePopupMenu makes a common set of items and then adds a section chosen by
' mvarDataType: inner functions for rows and columns, calculated-measure templates for measures,
' nothing for filters. PrepareParserObjects reads the members for the axis from mvarQueryDesigner
' and passes each one through DropItemOnListView. The reorder methods set BlocCheckedChange to
' True while they change the list and raise PropertyChanged with PropertyTag once the change is
' done.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports CP = GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class QueryDesignerDataSource
        Inherits AdomdControlBase.BaseToolBarListView

#Region "PREPARE POPUP MENU."

        ''' <summary>
        ''' Each call creates every menu item again, adds them to PopupMenu in display order, adds
        ''' the section for the data type, and assigns icons last so that every item exists before
        ''' its image is set.
        ''' </summary>
        Public Overrides Sub PreparePopupMenu()

            MenuEdit = New ToolStripMenuItem(POPUP_MENU_EDIT)
            MenuFind = New ToolStripMenuItem(POPUP_MENU_FIND)
            MenuDelete = New ToolStripMenuItem(POPUP_MENU_DELETE)
            MenuUseAsWith = New ToolStripMenuItem("WITH_DEFINITION")
            MenuMoveElements = New ToolStripMenuItem(MOVE_ELEMENTS)
            MenuDesignerParameter = New ToolStripMenuItem(POPUP_MENU_DESIGNER_PARAMETER)
            MenuSelectAll = New ToolStripMenuItem(POPUP_MENU_SELECT_ALL)
            MenuCopyToClipboard = New ToolStripMenuItem("Copy")
            MenuReorderTuple = New ToolStripMenuItem("REORDER_TUPLE")

            MenuPasteFromClipboard = New ToolStripMenuItem("Paste")

            MenuMoveToRows = New ToolStripMenuItem(POPUP_MENU_MOVE_TO_ROWS)
            MenuMoveToColumns = New ToolStripMenuItem(POPUP_MENU_MOVE_TO_COLUMNS)
            MenuMoveToFilter = New ToolStripMenuItem(POPUP_MENU_MOVE_TO_FILTER)
            MenuSwapAxes = New ToolStripMenuItem(POPUP_MENU_SWAP_AXES)

            MenuMoveUp = New ToolStripMenuItem(POPUP_MENU_MOVE_UP)
            MenuMoveDown = New ToolStripMenuItem(POPUP_MENU_MOVE_DOWN)

            MenuMemberFunctions = New ToolStripMenuItem(POPUP_MENU_EXTENDED_PROPERTIES)
            MenuProperties = New ToolStripMenuItem(POPUP_MENU_PROPERTIES)

            MenuMoveDimensionToRows = New ToolStripMenuItem(POPUP_MENU_MOVE_DIMENSION_TO_ROWS)
            MenuMoveDimensionToColumns = New ToolStripMenuItem(POPUP_MENU_MOVE_DIMENSION_TO_COLUMNS)
            MenuMoveDimensionToFilter = New ToolStripMenuItem(POPUP_MENU_MOVE_DIMENSION_TO_FILTER)
            MenuMemberFunction_Sep = New ToolStripSeparator

            ' The three dimension-move items start hidden but are still added to the Move Elements
            ' submenu below, so changing Visible is enough to show them later.
            MenuMoveDimensionToRows.Visible = False
            MenuMoveDimensionToColumns.Visible = False
            MenuMoveDimensionToFilter.Visible = False

            ' The order of these Add calls is the order of the top-level menu from top to bottom.
            ' Separators are new instances each time because a ToolStrip item can belong to only
            ' one strip.
            PopupMenu.Items.Add(MenuDesignerParameter)

            MenuEdit.DropDownItems.Add(New ToolStripSeparator)



            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(MenuDelete)
            PopupMenu.Items.Add(MenuSelectAll)
            PopupMenu.Items.Add(MenuUseAsWith)
            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(MenuItemDimFunctions)
            PopupMenu.Items.Add(New ToolStripSeparator)

            PopupMenu.Items.Add(MenuCopyToClipboard)
            PopupMenu.Items.Add(MenuPasteFromClipboard)
            PopupMenu.Items.Add(MenuFind)

            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(MenuProperties)
            PopupMenu.Items.Add(New ToolStripSeparator)
            PopupMenu.Items.Add(MenuMoveElements)
            PopupMenu.Items.Add(MenuReorderTuple)

            ' The submenu lists the row, column and filter moves first, then their dimension
            ' variants, then Swap Axes, then Move Up and Move Down, with separators between the
            ' groups.
            MenuMoveElements.DropDownItems.Add(MenuMoveToRows)
            MenuMoveElements.DropDownItems.Add(MenuMoveToColumns)
            MenuMoveElements.DropDownItems.Add(MenuMoveToFilter)

            MenuMoveElements.DropDownItems.Add(MenuMoveDimensionToRows)
            MenuMoveElements.DropDownItems.Add(MenuMoveDimensionToColumns)
            MenuMoveElements.DropDownItems.Add(MenuMoveDimensionToFilter)

            MenuMoveElements.DropDownItems.Add(New ToolStripSeparator)
            MenuMoveElements.DropDownItems.Add(MenuSwapAxes)
            MenuMoveElements.DropDownItems.Add(New ToolStripSeparator)
            MenuMoveElements.DropDownItems.Add(MenuMoveUp)
            MenuMoveElements.DropDownItems.Add(MenuMoveDown)

            PopupMenu.Items.Add(MenuMemberFunction_Sep)
            PopupMenu.Items.Add(MenuMemberFunctions)

            ' Rows and columns get an Inner Functions submenu that PrepareInnerSetFunction fills.
            ' Measures get a calculated-measure tree. FilterData and any other value add nothing
            ' past the member-functions entry.
            Select Case mvarDataType
                Case DataTypeEnum.RowsData, DataTypeEnum.ColumnsData

                    ' MenuInnerFunctions is assigned only in this branch, which is why the icon
                    ' step below checks it for Nothing before it sets an image.
                    MenuInnerFunctions = New ToolStripMenuItem("Inner Functions")

                    MenuInnerFunction_Sep = New ToolStripSeparator

                    PrepareInnerSetFunction(MenuInnerFunctions)

                    PopupMenu.Items.Add(MenuInnerFunction_Sep)
                    PopupMenu.Items.Add(MenuInnerFunctions)

                Case DataTypeEnum.FilterData

                Case DataTypeEnum.MeasureData

                    ' The measure section is a three-level tree. Calculated Measure holds the
                    ' Accumulated group (entry 10, then templates 1 to 4), the Average group
                    ' (entry 50, then templates 5 to 8), and the single entries 100, 200, 300 and
                    ' 299, with a separator between each pair.
                    MenuCalculatedMeasure = New ToolStripMenuItem(POPUP_MENU_CALCULATED_MEASURE)
                    MenuMeasureTemplate_ACCUMULATED = New ToolStripMenuItem(POPUP_MENU_MEASURE_TEMPLATE_ACCUMULATED)
                    MenuMeasureTemplate_AVERAGE = New ToolStripMenuItem(POPUP_MENU_MEASURE_TEMPLATE_AVERAGE)
                    MenuMeasureTemplate_10 = New ToolStripMenuItem(POPUP_MENU_MEASURE_TEMPLATE_10)
                    MenuMeasureTemplate_50 = New ToolStripMenuItem(POPUP_MENU_MEASURE_TEMPLATE_50)
                    MenuMeasureTemplate_100 = New ToolStripMenuItem(POPUP_MENU_MEASURE_TEMPLATE_100)
                    MenuMeasureTemplateSimpleCalculations_200 = New ToolStripMenuItem(POPUP_MENU_MEASURE_TEMPLATE_SIMPLECALCULATIONS_200)
                    MenuMeasureTemplateSimpleCalculations_300 = New ToolStripMenuItem("relative_calculations")
                    MenuMeasureTemplateMathCalculations_299 = New ToolStripMenuItem("math_calculations")
                    MenuMeasureSimpleCalculation = New ToolStripMenuItem(POPUP_MENU_MEASURE_SIMPLE_CALCULATION)
                    MenuMeasureTemplate_1 = New ToolStripMenuItem(POPUP_MENU_MEASURE_TEMPLATE_1)
                    MenuMeasureTemplate_2 = New ToolStripMenuItem(POPUP_MENU_MEASURE_TEMPLATE_2)
                    MenuMeasureTemplate_3 = New ToolStripMenuItem(POPUP_MENU_MEASURE_TEMPLATE_3)
                    MenuMeasureTemplate_4 = New ToolStripMenuItem(POPUP_MENU_MEASURE_TEMPLATE_4)
                    MenuMeasureTemplate_5 = New ToolStripMenuItem(POPUP_MENU_MEASURE_TEMPLATE_5)
                    MenuMeasureTemplate_6 = New ToolStripMenuItem(POPUP_MENU_MEASURE_TEMPLATE_6)
                    MenuMeasureTemplate_7 = New ToolStripMenuItem(POPUP_MENU_MEASURE_TEMPLATE_7)
                    MenuMeasureTemplate_8 = New ToolStripMenuItem(POPUP_MENU_MEASURE_TEMPLATE_8)

                    ' Accumulated and Average are added to their parent before their own children
                    ' are filled in. This works because the drop-down collections are only read
                    ' when the menu opens.
                    MenuCalculatedMeasure.DropDownItems.Add(MenuMeasureTemplate_ACCUMULATED)
                    MenuCalculatedMeasure.DropDownItems.Add(New ToolStripSeparator)
                    MenuCalculatedMeasure.DropDownItems.Add(MenuMeasureTemplate_AVERAGE)

                    MenuMeasureTemplate_ACCUMULATED.DropDownItems.Add(MenuMeasureTemplate_10)
                    MenuMeasureTemplate_ACCUMULATED.DropDownItems.Add(New ToolStripSeparator)
                    MenuMeasureTemplate_ACCUMULATED.DropDownItems.Add(MenuMeasureTemplate_1)
                    MenuMeasureTemplate_ACCUMULATED.DropDownItems.Add(MenuMeasureTemplate_2)
                    MenuMeasureTemplate_ACCUMULATED.DropDownItems.Add(MenuMeasureTemplate_3)
                    MenuMeasureTemplate_ACCUMULATED.DropDownItems.Add(MenuMeasureTemplate_4)

                    MenuMeasureTemplate_AVERAGE.DropDownItems.Add(MenuMeasureTemplate_50)
                    MenuMeasureTemplate_AVERAGE.DropDownItems.Add(New ToolStripSeparator)
                    MenuMeasureTemplate_AVERAGE.DropDownItems.Add(MenuMeasureTemplate_5)
                    MenuMeasureTemplate_AVERAGE.DropDownItems.Add(MenuMeasureTemplate_6)
                    MenuMeasureTemplate_AVERAGE.DropDownItems.Add(MenuMeasureTemplate_7)
                    MenuMeasureTemplate_AVERAGE.DropDownItems.Add(MenuMeasureTemplate_8)

                    MenuCalculatedMeasure.DropDownItems.Add(New ToolStripSeparator)
                    MenuCalculatedMeasure.DropDownItems.Add(MenuMeasureTemplate_100)
                    MenuCalculatedMeasure.DropDownItems.Add(New ToolStripSeparator)
                    MenuCalculatedMeasure.DropDownItems.Add(MenuMeasureTemplateSimpleCalculations_200)
                    MenuCalculatedMeasure.DropDownItems.Add(New ToolStripSeparator)
                    MenuCalculatedMeasure.DropDownItems.Add(MenuMeasureTemplateSimpleCalculations_300)
                    MenuCalculatedMeasure.DropDownItems.Add(New ToolStripSeparator)
                    MenuCalculatedMeasure.DropDownItems.Add(MenuMeasureTemplateMathCalculations_299)

                    PopupMenu.Items.Add(New ToolStripSeparator)

                    PopupMenu.Items.Add(MenuCalculatedMeasure)

                Case Else

            End Select

            ' Icons are optional. With no image list, or an empty one, the method returns with the
            ' menu already complete and without images. The count check only rules out an empty
            ' list, so every index read below, up to 200, must exist in ImageList16.
            If ImageList16 Is Nothing Then Exit Sub
            If ImageList16.Images.Count <= 0 Then Exit Sub

            MenuDelete.Image = ImageList16.Images(28)
            MenuEdit.Image = ImageList16.Images(7)

            MenuFind.Image = ImageList16.Images(31)

            MenuCopyToClipboard.Image = ImageList16.Images(24)
            MenuPasteFromClipboard.Image = ImageList16.Images(25)

            MenuMoveToRows.Image = ImageList16.Images(158)
            MenuMoveToColumns.Image = ImageList16.Images(159)
            MenuMoveToFilter.Image = ImageList16.Images(160)

            MenuSwapAxes.Image = ImageList16.Images(52)

            MenuMoveUp.Image = ImageList16.Images(34)
            MenuMoveDown.Image = ImageList16.Images(35)

            MenuProperties.Image = ImageList16.Images(30)
            MenuItemDimFunctions.Image = ImageList16.Images(200)

            ' The dimension variants use the same icons as the plain row, column and filter move
            ' items.
            MenuMoveDimensionToRows.Image = ImageList16.Images(158)
            MenuMoveDimensionToColumns.Image = ImageList16.Images(159)
            MenuMoveDimensionToFilter.Image = ImageList16.Images(160)

            If Not MenuInnerFunctions Is Nothing Then
                MenuInnerFunctions.Image = ImageList16.Images(53)
            End If

            ' This check matches the branch that creates the measure items, so these items are set
            ' only when they were created in this call.
            If mvarDataType = DataTypeEnum.MeasureData Then

                MenuCalculatedMeasure.Image = ImageList16.Images(144)
                MenuMeasureTemplate_1.Image = ImageList16.Images(144)
                MenuMeasureTemplate_2.Image = ImageList16.Images(144)
                MenuMeasureTemplate_3.Image = ImageList16.Images(144)
                MenuMeasureTemplate_4.Image = ImageList16.Images(144)
                MenuMeasureTemplate_5.Image = ImageList16.Images(144)
                MenuMeasureTemplate_6.Image = ImageList16.Images(144)
                MenuMeasureTemplate_7.Image = ImageList16.Images(144)
                MenuMeasureTemplate_8.Image = ImageList16.Images(144)

            End If

        End Sub

#End Region 'PREPARE POPUP MENU.

#Region "Prepare Listview from QueryDesigner"


        ''' <summary>
        ''' Fills the list from the query designer. Nothing happens unless a designer with a cube is
        ''' set. Each valid member is added through the same DropItemOnListView path that a drop
        ''' uses.
        ''' </summary>
        Public Sub PrepareParserObjects()
            If mvarQueryDesigner Is Nothing Then Exit Sub
            If mvarQueryDesigner.Cube Is Nothing Then Exit Sub

            ' Get collection of ParserObjects from QueryDesigner to load into ListView Control
            Dim lstParserObjects As ParserObjects = Nothing

            ' DataType is compared by its string form. Codes "0" and "1" also pass that axis's CP
            ' hierarchies to SetCPHierarchies with False. Codes "3" and "2" load members only. Any
            ' other code leaves before the list is touched.
            Select Case CStr(DataType)
                Case "0"
                    lstParserObjects = mvarQueryDesigner.GetRowMembers()
                    SetCPHierarchies(mvarQueryDesigner.GetRowCPHeirarchies, False)
                Case "1"
                    lstParserObjects = mvarQueryDesigner.GetColumnMembers()
                    SetCPHierarchies(mvarQueryDesigner.GetColumnCPHeirarchies, False)
                Case "3"
                    lstParserObjects = mvarQueryDesigner.GetFilterMembers()
                Case "2"
                    lstParserObjects = mvarQueryDesigner.GetDataMembers()
                Case Else
                    Exit Sub
            End Select

            ' These exits come before BeginUpdate, so BeginUpdate and EndUpdate stay paired on
            ' every path that reaches the loop.
            If lstParserObjects Is Nothing Then Exit Sub
            If lstParserObjects.Count <= 0 Then Exit Sub

            ListViewControl.BeginUpdate()

            Dim lstParserObject As ParserObject
            For Each lstParserObject In lstParserObjects
                ' Objects that are invalid, or that have no server object, are skipped. If a level
                ' or member carries an inner function, PrepareWithMembers(Cube) runs before the
                ' item is dropped, so the function has its members when the item is added.
                If lstParserObject.IsValidObject AndAlso Not lstParserObject.ServerObject Is Nothing Then
                    Select Case True
                        Case TypeOf lstParserObject.ServerObject Is CP.CPLevel
                            If Not CType(lstParserObject.ServerObject, CP.CPLevel).CPInnerFunction Is Nothing Then CType(lstParserObject.ServerObject, CP.CPLevel).CPInnerFunction.PrepareWithMembers(Cube)
                        Case TypeOf lstParserObject.ServerObject Is CP.CPMember
                            If Not CType(lstParserObject.ServerObject, CP.CPMember).CPInnerFunction Is Nothing Then CType(lstParserObject.ServerObject, CP.CPMember).CPInnerFunction.PrepareWithMembers(Cube)
                    End Select
                    ' IsPrepareParserObject is True only during each DropItemOnListView call made
                    ' by this load. It is reset right after the call, so drops made at any other
                    ' time see False.
                    IsPrepareParserObject = True
                    DropItemOnListView(lstParserObject.ServerObject, False)
                    IsPrepareParserObject = False
                End If
            Next

            ListViewControl.EndUpdate()

        End Sub

        ''' <summary>
        ''' Leaves the move itself to Tools.ListItemMoveUpDown. BlocCheckedChange stays True while
        ''' items move, and PropertyChanged is raised only when the helper returns True.
        ''' </summary>
        Private Sub MoveUpDown(ByVal MoveUp As Boolean)

            BlocCheckedChange = True

            If Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryDesigner.Tools.ListItemMoveUpDown(ListViewControl, MoveUp) Then

                RaiseEvent PropertyChanged(Me, PropertyEnum.PropertyTag, Nothing)

            End If

            BlocCheckedChange = False

        End Sub

        ''' <summary>
        ''' Moves src next to dst by inserting a clone and removing the original, then moves the
        ''' other selected items in after it. Each item's Tag must be a CP.IHierarchy, because
        ''' hierarchies are compared by Heirarchy.UniqueName.
        ''' </summary>
        Private Sub InsertItems(ByVal src As ListViewItem, ByVal dst As ListViewItem)

            Dim newsrc As ListViewItem = src.Clone
            Dim Hrc1 As CP.IHierarchy = src.Tag
            Dim Hrc2 As CP.IHierarchy = dst.Tag

            Dim lst As ListView = src.ListView
            Dim idx As Integer = dst.Index
            Dim srci As Integer = src.Index

            Dim ins As Boolean = False
            ' Moving up inserts at dst's index, so the item lands before dst. Moving down inserts
            ' at dst's index plus 1, because src still sits above dst when the insert happens. For
            ' example, in A0 B1 C2 D3 with src A and dst C, idx is 3; after the insert and the
            ' removal the list reads B C A' D. ins records that the move was downward.
            If src.Index > dst.Index Then
                idx = dst.Index
            Else
                idx = dst.Index + 1
                ins = True
            End If

            If Not lst Is Nothing Then lst.BeginUpdate()

            Dim _NeedSel As Boolean = False
            If ListViewControl.SelectedItems.Count > 0 Then
                ' need selection
                Dim lvi As ListViewItem
                For Each lvi In ListViewControl.SelectedItems
                    If lvi.Index = src.Index Then
                        _NeedSel = True
                        Exit For
                    End If
                Next
            End If

            ' BlocCheckedChange is set before the first insert and is cleared only after
            ' EndUpdate, so every insert and remove below runs with the flag set.
            BlocCheckedChange = True

            ' Insert Item in ListView
            dst.ListView.Items.Insert(idx, newsrc)
            ' === Remove all selected and move them
            lst.Items.Remove(src)

            ' Each other selected item is cloned, the clone is inserted at idx, and the original
            ' is removed. For an upward move, idx goes up by one for each item, so the items
            ' follow the moved clone in selection order. For a downward move, idx is not advanced.
            Dim sel As ListViewItem
            For Each sel In ListViewControl.SelectedItems
                Dim newitem As ListViewItem
                If sel.Index <> newsrc.Index Then
                    If Not ins Then
                        idx = idx + 1
                    End If

                    newitem = sel.Clone
                    dst.ListView.Items.Insert(idx, newitem)
                    lst.Items.Remove(sel)
                End If
            Next

            ' This step runs only when the move was downward and landed on an item of another
            ' hierarchy. Every remaining item that shares src's hierarchy, except the clone
            ' (matched by hash code), is collected in list order. The array is sized Count plus 1,
            ' so it can hold every item.
            If srci < dst.Index Then
                If Hrc1.Heirarchy.UniqueName <> Hrc2.Heirarchy.UniqueName Then

                    Dim tmp_itm(lst.Items.Count) As ListViewItem
                    Dim i As Integer = 0
                    For Each lvi As ListViewItem In lst.Items
                        Dim Hrc_c As CP.IHierarchy = lvi.Tag
                        If Hrc_c.Heirarchy.UniqueName <> Hrc1.Heirarchy.UniqueName OrElse lvi.GetHashCode = newsrc.GetHashCode Then
                            ' do nothing
                        Else
                            tmp_itm(i) = lvi
                            i = i + 1
                        End If

                    Next


                    ' The upper bound i - 1 is read once when the loop starts, and then i is
                    ' reused as the index. Removing each collected item and adding it again moves
                    ' it to the end of the list and keeps the items in their order. For example,
                    ' two collected items give i = 2, and tmp_itm(0) and then tmp_itm(1) are moved
                    ' to the end.
                    For i = 0 To i - 1
                        lst.Items.Remove(tmp_itm(i))
                        lst.Items.Add(tmp_itm(i))
                    Next

                End If

            End If

            If Not lst Is Nothing Then lst.EndUpdate()

            BlocCheckedChange = False

            ' PropertyChanged is raised on every call. The clone is then selected by its new index
            ' through ListViewControl_Selection and scrolled into view through the first selected
            ' item.
            RaiseEvent PropertyChanged(Me, PropertyEnum.PropertyTag, Nothing)

            If Not newsrc Is Nothing Then
                ListViewControl_Selection(newsrc.Index)
                ListViewControl.SelectedItems(0).EnsureVisible()
            End If


        End Sub

        ''' <summary>
        ''' Does the same as InsertItems for one item. It uses the same rule for the insert index
        ''' and the same regrouping of src's hierarchy, but it leaves the other selected items where
        ''' they are.
        ''' </summary>
        Private Sub InsertItem(ByVal src As ListViewItem, ByVal dst As ListViewItem)

            Dim newsrc As ListViewItem = src.Clone
            Dim Hrc1 As CP.IHierarchy = src.Tag
            Dim Hrc2 As CP.IHierarchy = dst.Tag

            Dim lst As ListView = src.ListView
            Dim idx As Integer = dst.Index
            Dim srci As Integer = src.Index

            If src.Index > dst.Index Then
                idx = dst.Index
            Else
                idx = dst.Index + 1
            End If

            If Not lst Is Nothing Then lst.BeginUpdate()

            Dim _NeedSel As Boolean = False
            If ListViewControl.SelectedItems.Count > 0 Then
                ' need selection
                Dim lvi As ListViewItem
                For Each lvi In ListViewControl.SelectedItems

                    If lvi.Index = src.Index Then
                        _NeedSel = True
                        Exit For
                    End If

                Next
            End If

            BlocCheckedChange = True

            dst.ListView.Items.Insert(idx, newsrc)
            lst.Items.Remove(src)

            ' This is the same condition InsertItems checks with two nested Ifs: the move was
            ' downward and the two items belong to different hierarchies, compared by UniqueName.
            If srci < dst.Index AndAlso Hrc1.Heirarchy.UniqueName <> Hrc2.Heirarchy.UniqueName Then
                Dim tmp_itm(lst.Items.Count) As ListViewItem
                Dim i As Integer = 0
                For Each lvi As ListViewItem In lst.Items
                    Dim Hrc_c As CP.IHierarchy = lvi.Tag
                    If Hrc_c.Heirarchy.UniqueName <> Hrc1.Heirarchy.UniqueName OrElse lvi.GetHashCode = newsrc.GetHashCode Then
                        ' do nothing
                    Else
                        tmp_itm(i) = lvi
                        i = i + 1
                    End If
                Next
                ' Collected items are removed and added again in order, so the items of src's
                ' hierarchy move together to the end of the list.
                For i = 0 To i - 1
                    lst.Items.Remove(tmp_itm(i))
                    lst.Items.Add(tmp_itm(i))
                Next
            End If

            If Not lst Is Nothing Then lst.EndUpdate()

            BlocCheckedChange = False

            RaiseEvent PropertyChanged(Me, PropertyEnum.PropertyTag, Nothing)

            ' After EndUpdate and PropertyChanged, the moved clone is selected by its index and
            ' scrolled into view.
            If Not newsrc Is Nothing Then
                ListViewControl_Selection(newsrc.Index)
                ListViewControl.SelectedItems(0).EnsureVisible()
            End If
        End Sub

#End Region


    End Class

End Namespace
