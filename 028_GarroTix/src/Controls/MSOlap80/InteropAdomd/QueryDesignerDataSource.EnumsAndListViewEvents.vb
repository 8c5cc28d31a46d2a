#Region "Imports"
' Local Namespaces


Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
#End Region ' Imports

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView

    ' Declare the property changed handler type
    Public Delegate Sub PropertyChangeHandler(ByVal MySender As QueryDesignerDataSource, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)

    ' Declare the property enumerator shared between the custom control and form
    Public Enum PropertyEnum
        ''' <summary>
        ''' Values are explicit and the same enum is used by the form, so adding a member does not
        ''' shift the numbers of existing ones.
        ''' </summary>
        ItemAdded = 0
        ItemDeleted = 1
        ItemMoved = 2
        ItemMoveToRow = 3
        ItemMoveToColumn = 4
        ItemMoveToFilter = 5
        ItemSwapped = 6
        ItemSelected = 7
        [Properties] = 8
        StatusInfo = 9
        ItemClearAll = 10
        DimensionMoveToRow = 11
        DimensionMoveToColumn = 12
        DimensionMoveToFilter = 13

        ' Time functions
        ParallelPeriod = 14
        PeriodToDate = 15
        ItemCreateSet = 16
        ItemOrganizeDimensions = 17

        ' Dimension functions
        RowFunction = 18
        ColumnFunction = 19
        RemoveRowFunction = 20
        RemoveColumnFunction = 21
        EditRowFunction = 22
        EditColumnFunction = 23
        ItemCreateMember = 24

        'Used for when items should not be generating (overridden response values) after being added.
        ItemAddedUseGenerateFalse = 25
        ItemAddedUseGenerateTrue = 26

        'Used for deciding when properties should be displayed in the control
        ChangeDisplayType = 27

        ItemCreateTuple = 28

        'Now when you click on an olap inner function it will bring back a dialog 
        RowFunction_External = 29
        ColumnFunction_External = 30
        Item_UseTuple = 31
        RepaintRows = 32
        ' Further changes the list reports, numbered on from RepaintRows.
        ListViewItems
        ItemModified
        InnerQueries
        FontBold
        FontItalic
        FontUnderline
        FontStrikeout
        ' Numbered past the slot that CellProperties held, so the members below keep their values.
        Underline2000 = FontStrikeout + 2
        Bold2000
        Italic2000
        Undoline2000
        NotBold2000
        NotItalic2000
        FontFore1
        FontFore2
        FontBack1
        FontBack2
        CellFore1
        CellFore2
        CellBack1
        CellBack2
        CustomMemberFore1
        CustomMemberFore2
        CustomMemberBack1
        CustomMemberBack2
        Highlight
        Writable
        RemoveMemberProperies
        QueryCode
        ColumnFunctionSelected
        RowFunctionSelected
        ColumnFunctionDeleted
        RowFunctionDeleted
        SwapFilterToColumn
        SwapRowToFilter
        ShowFilterAction
        SetNonEmpty
        InsertHierarchyInMsGroup
        InsertHierarchyInSet
        InsertDimensionInSet
        InsertHierarchyAsTupleSet
        DropMeasures
        DropChapters
        DropDimInListOlap
        SwapAxes
        ItemSelectedExecuteProperty
        ClearDataArea
        PropertyPostBack
        RefreshDesigner
        ' Numbered past the slot that MemberAdded held, so the members below keep their values.
        HasChanged = RefreshDesigner + 2
        ShowColumns
        ListViewControl
        RefreshDataSource
        InitialiseDataSource
        ClearAllItems
        NewCPParralleMember
        SelectedHierarchy
        ToolStripButtonEnable
        [Default]
        ItemsCleared
        SpecialFunctionAppliedToObject
        SpecialFunctionAppliedToObject_MEASURE
        SetChanged
        SpecialFunctionAppliedToObject_PlainFunction
        SpecialFunctionRemovedFromObject
        SpecialFunctionRemovedFromObject_MEASURE
        SpecialFunctionEdit
        SpecialFunctionEdit_MEASURE
        ' Numbered past the slots that IS_AddPeriods and IS_RemovePeriods held, so the members below keep their values.
        None = SpecialFunctionEdit_MEASURE + 3
        Explicite_ReorderADOMD
        Empthy
        LeftAsInternal
        RightAsInternal
        ExpandMember
        listRebind
        PropertyMeasureAdded
        ' A list item's Functions raise this once the function is on the item's hierarchy: the form
        ' rebuilds the query as for an added item. The member below keeps its number.
        PropertyDimensionFunctionsChanged = ItemAdded
        RefreshQueryDimensionListProperty = PropertyMeasureAdded + 2
        OlapClearAll = ItemClearAll
        ' The list raises these for its delete and for its moves (menu, keys, dragging in the list).
        NodeIsChecked = ItemDeleted
        ' The result table's commands to the designer (a dimension's Remove, RemoveFilter, a measure's
        ' Remove or Isolate) raise these once they took items out of the list, left empty or not.
        NoItemSelectedForMove = ItemDeleted
        SelectedItemForMove = ItemDeleted
        PropertyTag = ItemMoved
        ItemMoveUpDown = ItemMoved
        ' A paste or a direct drop raises this once its items are in the list.
        HierarchiesInDesignerColumnList = ItemAdded
        ' The result table's Add Filter / Replace Filter raise this once the picked members are in the filter list.
        SlicerAddMember = ItemAdded
        ' Create Set raises this once the new set stands in the list in place of its members.
        Ev_CPMemberUpdate = ItemAdded
        ' A member made in a list (Create Member: the simple calculation, the MDX expression, a
        ' time member's lag) raises these once it stands in the list.
        Member = ItemAdded
        PropListView = ItemAdded
        ' The list item menu's ranges (">>> : member", "member : <<<"), parallel period, first
        ' child and ascendants raise these once their entry stands in the list.
        ItemsChanged = ItemAdded
        NothingSpecial = ItemAdded
        ' The list item menu's last child, children and descendants (a level) raise this once
        ' their entry stands in the list.
        BlocCheckedChangeProperty = ItemAdded
        ' A list's Push to filter (the table's and the graph's menus) and a drag into the filter list
        ' raise this once the dimension's member is to move to the filter.
        MoveDimensionToFilter = DimensionMoveToFilter
        ' A list's Move to rows / to columns (its item menu, the table's and the graph's menus, a drag
        ' between the lists) raise these once the hierarchy's items are to move.
        MoveDimensionToRows = DimensionMoveToRow
        MoveDimensionToColumns = DimensionMoveToColumn
        ' The designer's Cell Properties dialog raises this on OK: its query is rebuilt with the
        ' chosen properties as for a changed setting.
        CellProperties = SetNonEmpty
        ' A list item's Inner Functions (Top Count and the others) raise this once the function's
        ' item stands in the list: the query is rebuilt as for any item added.
        MemberAdded = ItemAdded
        ' A list's Use Generate Function in Set, ticked or unticked, raises these: the query is
        ' rebuilt with the lists' Generate setting as for a changed layout.
        IS_AddPeriods = HasChanged
        IS_RemovePeriods = HasChanged
    End Enum

    Public Enum DataTypeEnum
        ''' <summary>
        ''' Undefined lies outside 0 to 3, the range of real data kinds.
        ''' </summary>
        Undefined = -1
        RowData = 0
        ColumnData = 1
        MeasureData = 2
        FilterData = 3
        ' Further data kinds, numbered on from FilterData.
        RowsData
        ColumnsData
        Column
        Row
        PageData
        Dimension
        Measure
        ' The names the set function lists read their own kind under.
        Columns = ColumnData
        Rows = RowData
    End Enum



#Region "Handle Events"

 
    Private Sub OnMenuEditDimFunction(ByVal MySender As Object, ByVal MyEvents As System.EventArgs)
        If MySender Is Nothing Then Return
        ' Exact type test: a subclass of ToolStripMenuItem fails it and the handler does nothing.
        If Not (MySender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem)) Then Return

        Dim MyItem As System.Windows.Forms.ToolStripMenuItem = MySender
        If MyItem Is Nothing Then Return
        If MyItem.Tag Is Nothing Then Return
        ' The clicked menu item's Tag must be exactly a CPInnerFunction and its parent menu item's
        ' Tag exactly a CPHeirarchy; anything else ends the handler silently.
        If Not (MyItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerFunction)) Then Return
        If MyItem.OwnerItem Is Nothing Then Return
        If MyItem.OwnerItem.Tag Is Nothing Then Return
        If Not (MyItem.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy)) Then Return
        Dim MyCPHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy = MyItem.OwnerItem.Tag
        Dim MyCPInnerFunction As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerFunction = MyItem.Tag
        Dim isAdded As Boolean = False
        Dim IsTimeHierarchy As Boolean = False
        Dim IsTimeValid As Boolean = False
        Dim timeName As String = ""
        ' IsTimeValid turns True only after IsTimeHierarchy was read without an exception. If
        ' UniqueName then throws, IsTimeValid stays True and timeName stays empty.
        Try
            IsTimeHierarchy = MyCPHeirarchy.Heirarchy.IsTimeHierarchy
            IsTimeValid = True
            timeName = MyCPHeirarchy.Heirarchy.UniqueName
        Catch
        End Try

        ' This runs before the dialog is built, which receives DesignerClipboard.
        OnMenuCheckClipboard_External(Me, Nothing)

        ' Reads mvarQueryDesigner.Cube, so the query designer must be assigned before this menu
        ' item can be used.
        Dim myFormInnerFunction As New FormOlapInnerFunctionSelector(mvarQueryDesigner.Cube, MyCPInnerFunction, IsTimeHierarchy, IsTimeValid, timeName, True, DesignerClipboard)
        myFormInnerFunction.ImageList16 = ImageList16
        myFormInnerFunction.ImageList16Olap = ImageList16Olap
        myFormInnerFunction.SetButtonIcons()
        myFormInnerFunction.InitColors()
        ' The dialog is owned by CPParentForm when one is set, otherwise by this control. After
        ' the modal call returns, the owner is brought back to the front.
        If CPParentForm IsNot Nothing Then
            myFormInnerFunction.ShowDialog(CPParentForm)
            myFormInnerFunction.SendToBack()
            CPParentForm.BringToFront()
        Else
            myFormInnerFunction.ShowDialog(Me)
            myFormInnerFunction.SendToBack()
            Me.BringToFront()
        End If

        ' Only DialogOk counts as a change. Closing the dialog any other way raises no event.
        If myFormInnerFunction.DialogOk = True Then
            MyCPInnerFunction = myFormInnerFunction.CPInnerFunction
            isAdded = True
        End If

        ' Explicit Clean-up
        myFormInnerFunction.Close()
        myFormInnerFunction.Dispose()
        myFormInnerFunction = Nothing

        If isAdded = True Then
            ' Process changed/deleted properties
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, Nothing)
        End If


    End Sub

    Private Sub OnMenuRemoveDimFunction(ByVal MySender As Object, ByVal MyEvents As System.EventArgs)
        If MySender Is Nothing Then Return
        If Not (MySender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem)) Then Return

        Dim MyItem As System.Windows.Forms.ToolStripMenuItem = MySender
        If MyItem Is Nothing Then Return
        If MyItem.Tag Is Nothing Then Return
        If Not (MyItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerFunction)) Then Return
        If MyItem.OwnerItem Is Nothing Then Return
        If MyItem.OwnerItem.Tag Is Nothing Then Return
        If Not (MyItem.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy)) Then Return
        Dim MyCPHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPHeirarchy = MyItem.OwnerItem.Tag


        ' Removes by the tag reference. The event then raised is ItemAdded, the same kind an edit
        ' reports, so listeners handle both alike.
        MyCPHeirarchy.CPInnerFunctions.Remove(MyItem.Tag)

        ' Process changed/deleted properties
        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, Nothing)
    End Sub

    Private Sub ListViewControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DoubleClick

    End Sub

    Private Sub ListViewControl_Mouse_DoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDoubleClick

    End Sub

    Private Sub ListViewControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        Dim MyHeirarchyWidth As Integer = ListViewControl.Columns(1).Width
        Dim MyFirstColumn As Integer = ListViewControl.Columns(0).Width
        IsMouseDown = True

        ' Every press resets the pass counter and the first-pass flag.
        passCount = 0
        FirstPass = True

        ' The check-box hit zone is the 24 pixels right after the width of column 1. For a width
        ' of 120, X from 120 to 144 counts as a check-box press.
        If (MyHeirarchyWidth + 24) < e.X Or MyHeirarchyWidth > e.X Then
            IsMouseOnCheckBoxDown = False
            CheckListItem = False
        Else
            IsMouseOnCheckBoxDown = True
            CheckListItem = True
        End If

        ' A double press calls the parameter handler on the press itself, not on a double-click
        ' event.
        If e.Clicks = 2 Then
            OnMenuParameter_External(sender, Nothing)

        End If


    End Sub

    Private Sub ListViewControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.SelectedIndexChanged
        Dim MyUp As Integer = 0

    End Sub

    Private Sub ListViewControl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseUp

        ' Highlighting runs only when MarkSelectedIndex is set. The copy list below is refreshed
        ' either way.
        If MarkSelectedIndex = True Then
            'Toggle the background color on the viewpoint items in the control.

            If lastSelected IsNot Nothing Then
                lastSelected.BackColor = GetElementColor(lastSelected.Tag)
                lastSelectedIndex = lastSelected.Index
            End If

            Try
                ' The loop counts over the copy list but indexes SelectedIndex. Both are filled
                ' from the same selection, so they hold one entry per previously selected item.
                ' Any exception here is swallowed.
                If ListSelectinClipboarda.Items.Count > 0 AndAlso SelectedIndex.Count > 0 Then
                    For i As Integer = 0 To (ListSelectinClipboarda.Items.Count - 1)
                        lastSelected = ListViewControl.Items(SelectedIndex(i))
                        lastSelected.BackColor = GetElementColor(lastSelected.Tag)
                        lastSelectedIndex = lastSelected.Index
                    Next
                End If
            Catch ex As Exception

            End Try


            ' SelectedIndex and ListSelectinClipboarda must already exist before any mouse-up,
            ' because this call is outside the Try.
            SelectedIndex.Clear()

            ' Both branches paint every selected item yellow and record its index. After the loop,
            ' lastSelected is the last selected item, or Nothing when nothing is selected.
            If (ListViewControl.SelectedItems.Count = 1) Then
                lastSelected = ListViewControl.SelectedItems(0)
                lastSelected.BackColor = Color.Yellow
                SelectedIndex.Clear()

                For i As Integer = 0 To (ListViewControl.SelectedItems.Count - 1)
                    Dim MyItem As ListViewItem = ListViewControl.SelectedItems(i)
                    lastSelected = MyItem
                    lastSelected.BackColor = Color.Yellow
                    SelectedIndex.Add(MyItem.Index)
                Next
            Else
                lastSelected = Nothing
                SelectedIndex.Clear()

                For i As Integer = 0 To (ListViewControl.SelectedItems.Count - 1)
                    Dim MyItem As ListViewItem = ListViewControl.SelectedItems(i)
                    lastSelected = MyItem
                    lastSelected.BackColor = Color.Yellow
                    SelectedIndex.Add(MyItem.Index)
                Next
            End If
        End If

        ' New items are built because a ListViewItem can belong to only one ListView at a time.
        ' The Tag is shared with the original item, not copied.
        If ListViewControl.SelectedItems.Count > 1 Then
            ListSelectinClipboarda.Items.Clear()
            For Each MyLV As ListViewItem In ListViewControl.SelectedItems
                Dim dropLX As New ListViewItem(MyLV.Text)
                dropLX.Tag = MyLV.Tag
                ListSelectinClipboarda.Items.Add(dropLX)

            Next
        Else
            Dim MyColString As String = ""
            ListSelectinClipboarda.Items.Clear()
            For Each MyLV As ListViewItem In ListViewControl.SelectedItems
                Dim dropLX As New ListViewItem(MyLV.Text)
                dropLX.Tag = MyLV.Tag
                ListSelectinClipboarda.Items.Add(dropLX)

            Next
        End If

        'Only Clear the pass counter if you are no longer processing sets of items
        If ListViewControl.SelectedItems.Count < 2 Then
            passCount = 0
        End If

    End Sub

    ''' <summary>
    ''' The fallback selection after an item is added when the caller holds no list item of its
    ''' own: the last item of the list, where AddListItem puts a new one. An empty list keeps no
    ''' selection.
    ''' </summary>
    Public Sub ListViewSelectItem()
        If ListViewControl.Items.Count > 0 Then ListViewControl_Selection(ListViewControl.Items.Count - 1)
    End Sub

    ''' <summary>
    ''' Makes the item at Index the only selection and repeats the mouse-up highlight and copy
    ''' refresh, whatever MarkSelectedIndex is. An index out of range throws on the first line, and
    ''' the outer Catch leaves everything unchanged.
    ''' </summary>
    Private Sub ListViewControl_Selection(ByVal Index As Integer)
        Try
            Dim MyOlapViewPointInfo As ListViewItem = ListViewControl.Items(Index)
            ListViewControl.SelectedItems.Clear()
            ListViewControl.Items(Index).Selected = True


            If lastSelected IsNot Nothing Then
                lastSelected.BackColor = GetElementColor(lastSelected.Tag)
               
                lastSelectedIndex = lastSelected.Index

            End If

            Try
                If ListSelectinClipboarda.Items.Count > 0 AndAlso SelectedIndex.Count > 0 Then
                    For i As Integer = 0 To (ListSelectinClipboarda.Items.Count - 1)
                        lastSelected = ListViewControl.Items(SelectedIndex(i))
                        lastSelected.BackColor = GetElementColor(lastSelected.Tag)
                        lastSelectedIndex = lastSelected.Index
                    Next
                End If
            Catch ex As Exception

            End Try


            SelectedIndex.Clear()

            If (ListViewControl.SelectedItems.Count = 1) Then
                lastSelected = ListViewControl.SelectedItems(0)
                lastSelected.BackColor = Color.Yellow

                SelectedIndex.Clear()

                For i As Integer = 0 To (ListViewControl.SelectedItems.Count - 1)
                    Dim MyItem As ListViewItem = ListViewControl.SelectedItems(i)
                    lastSelected = MyItem
                    lastSelected.BackColor = Color.Yellow
                    SelectedIndex.Add(MyItem.Index)
                Next
            Else
                lastSelected = Nothing
                SelectedIndex.Clear()

                For i As Integer = 0 To (ListViewControl.SelectedItems.Count - 1)
                    Dim MyItem As ListViewItem = ListViewControl.SelectedItems(i)
                    lastSelected = MyItem
                    lastSelected.BackColor = Color.Yellow
                    SelectedIndex.Add(MyItem.Index)
                Next
            End If


            If ListViewControl.SelectedItems.Count > 1 Then
                ListSelectinClipboarda.Items.Clear()
                For Each MyLV As ListViewItem In ListViewControl.SelectedItems
                    Dim dropLX As New ListViewItem(MyLV.Text)
                    dropLX.Tag = MyLV.Tag
                    ListSelectinClipboarda.Items.Add(dropLX)

                Next
            Else
                Dim MyColString As String = ""
                ListSelectinClipboarda.Items.Clear()
                For Each MyLV As ListViewItem In ListViewControl.SelectedItems
                    Dim dropLX As New ListViewItem(MyLV.Text)
                    dropLX.Tag = MyLV.Tag
                    ListSelectinClipboarda.Items.Add(dropLX)

                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Returns False only when a named set with more than one hierarchy is involved and an item in
    ''' the list IsSameHierarchy as element. The named set can be element itself or an item already
    ''' in the list. An empty list always returns True.
    ''' </summary>
    Public Function CanHold(ByVal element As Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement) As Boolean
    
        Dim holder As Boolean = TypeOf element Is Connectors.MSOlap80.AdomdInterop.Server.NamedSet
        Dim HasNamedSet As Boolean = False
        Dim ns As Connectors.MSOlap80.AdomdInterop.Server.NamedSet = Nothing

        ' When element is a named set, ns stays element for every item. Otherwise ns is taken from
        ' each item that is a named set.
        If holder = True Then
            ns = CType(element, Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
        End If

        For Each MyItem As ListViewItem In ListViewControl.Items
            Dim CheckObj As Connectors.MSOlap80.AdomdInterop.Server.IBaseOlapElement = MyItem.Tag

            ' if both are named sets, then don't allow it.
            HasNamedSet = TypeOf CheckObj Is Connectors.MSOlap80.AdomdInterop.Server.NamedSet

            If HasNamedSet = True AndAlso holder = False Then
                ns = CType(CheckObj, Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
            End If

            If ns IsNot Nothing Then
                If ns.Heirarchies.Count > 1 Then
                    If CheckObj.IsSameHierarchy(element) = True Then
                        Return False
                    End If
                End If
            End If
    
            ' Clears the item's named set so it does not carry over to the next item.
            If holder <> True Then
                ns = Nothing
            End If
            
        Next

        Return True
    End Function


  

#Region "New Models"
    ''' <summary>
    ''' Represents a ListBoxItem (item in the ListBox) for columns.
    ''' </summary>
    ''' <remarks>
    ''' Contains name and data members
    ''' </remarks>
    Public Class HierarchyRecord

        ''' <summary>
        ''' Member name
        ''' </summary>
        ''' <remarks></remarks>
        Public Name As String
        'Member Type
        Public Key As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="name">displayed name</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub
        Public Sub New(ByVal name As String, ByVal key As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
            Me.Name = name
            Me.Key = key
        End Sub
       
        
    End Class

#End Region 'New Models

End Class

End Namespace
