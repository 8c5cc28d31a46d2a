' Shows the member properties chosen in a query designer as list view items and keeps that list in
' step with the designer's row and column member property sets. Each item's Tag holds its
' ParserMemberProperty, and the methods that read or rebuild the list work from that Tag. Items
' arrive in four ways: loaded from the designer, dropped by drag and drop, or added and removed
' through the external calls that take a delimited key string. The popup menu edits filters,
' deletes, moves and toggles the include flag on items. Each change is reported through
' PropertyChanged with a PropertyEnum kind, and ArrangeMemberProperties writes the list back to
' the designer split by axis.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Strings
Imports GarroTix.Forms.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerMemberPropertyDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.MemberPropertySource

#Region "Property window"
    'Popup menu / constants
    Const POPUP_MENU_ADD As String = "&Add filter condition..."
    ''' <summary>
    ''' Default English captions for the popup menu items; PreparePopupMenu builds the items with
    ''' them and ResetLocalization later replaces the text with localized resources.
    ''' </summary>
    Const POPUP_MENU_REMOVE As String = "&Remove filter condition"
    Const POPUP_MENU_EDIT As String = "&Edit filter condition..."
    Const POPUP_MENU_DELETE As String = "&Delete"
    Const POPUP_MENU_MOVE_UP As String = "Move up"
    Const POPUP_MENU_MOVE_DOWN As String = "Move down"
#End Region

    ''' <summary>
    ''' Keeps the passed designer for loading and writing back member properties; the hit item
    ''' starts as Nothing, so the filter and include handlers exit until a mouse down on an item
    ''' sets one.
    ''' </summary>
    Public Sub New(ByRef MyQueryDesigner As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner)
        MyBase.New()
        InitializeComponent()
        'Initialise local copy of query designer
        mvarQueryDesigner = MyQueryDesigner
        mvarSelectedItem = Nothing
    End Sub

#Region "Enumeration & events"
    ''' <summary>
    ''' Change kinds carried by PropertyChanged. The first eleven have explicit values 0 to 10 and
    ''' the rest continue implicitly, so DragDropOnRows is 11 and ClearAllItems is 20. ItemClearAll
    ''' (10) and ClearAllItems (20) are different values, and the methods here raise ItemClearAll
    ''' when the list ends up empty.
    ''' </summary>
    Public Enum PropertyEnum
        ItemAdded = 0
        ItemDeleted = 1
        ItemEdited = 2
        ItemMoved = 3
        ItemSelected = 4
        FilterAdded = 5
        FilterDeleted = 6
        FilterEdited = 7
        Properties = 8
        StatusInfo = 9
        ItemClearAll = 10
        ' Further changes the list reports, numbered on from ItemClearAll.
        DragDropOnRows
        DragDropOnColumns
        DragDropOnFilters
        InsertItem
        DeleteItem
        SelectPopupMenu
        SetPopupMenu
        UnsetPopupMenu
        ShowProperty
        ClearAllItems
    End Enum

    ''' <summary>
    ''' Every raise in this file passes Me as the sender, even when OnMenuDelete_External or
    ''' OnMenuAdd_External changed another instance's list; MyData is either Nothing or the
    ''' ParserMemberProperty concerned, depending on the raising method.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByVal MySender As QueryDesignerMemberPropertyDataSource, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)
    ''' <summary>
    ''' Raised after each change to the list, to the hit item's selection, or to a listed property's
    ''' filter or include flag.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangeHandler
#End Region

#Region "Properties"
    ''' <summary>
    ''' Designer this list mirrors; when it is Nothing, loading and the filter and include handlers
    ''' exit, and ArrangeMemberProperties skips its designer calls.
    ''' </summary>
    Private mvarQueryDesigner As Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner
    ''' <summary>
    ''' Gate read by OnListViewDragOver; while it is False, every drag over the list gets no drop
    ''' effect.
    ''' </summary>
    Private mvarAllowDragDrop As Boolean
    ''' <summary>
    ''' Format name chosen in OnListViewDragOver and read in OnListViewDragDrop, so a drop depends
    ''' on the drag over that came before it; it is reset to an empty string on each drag over.
    ''' </summary>
    Private mvarFormatString As String

    Public Property AllowDragDrop() As Boolean
        Get
            Return mvarAllowDragDrop
        End Get
        Set(ByVal value As Boolean)
            mvarAllowDragDrop = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid; returns the list view's own item collection, so changes made
    ''' through it raise none of the events raised here.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property DataItems() As System.Windows.Forms.ListView.ListViewItemCollection
        Get
            Return Me.ListViewControl.Items
        End Get
    End Property

#End Region

#Region "Popup menu / declarations"
    ''' <summary>
    ''' Popup menu items created in PreparePopupMenu; their Click events are wired by Handles
    ''' clauses below, and OnListViewMouseDown sets their Enabled state before a right-click shows
    ''' the menu.
    ''' </summary>
    Friend WithEvents menuAddFilterCondition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuEditFilterCondition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuRemoveFilterCondition As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Its Checked mark mirrors IncludeInMeasure of the property hit by the last mouse down.
    ''' </summary>
    Friend WithEvents menuIncludeInMeasure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMoveUp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuMoveDown As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Item under the pointer at the last mouse down. It is Nothing when the click missed, the item
    ''' had no Tag, or the parent was busy. The filter and include handlers act on it, while delete
    ''' and move act on the list's selection instead.
    ''' </summary>
    Dim mvarSelectedItem As System.Windows.Forms.ListViewItem
#End Region

#Region "Helper functions"
    ''' <summary>
    ''' Load guard for PrepareParserObjects: set to True by the first load that passes its checks,
    ''' and nothing in this class sets it back to False, so later loads are skipped until a caller
    ''' resets myPrepare.
    ''' </summary>
    Dim mvarmyPrepare As Boolean = False
    Public Property myPrepare() As Boolean
        Get
            Return mvarmyPrepare
        End Get
        Set(ByVal Value As Boolean)
            mvarmyPrepare = Value
        End Set
    End Property
    ''' <summary>
    ''' Fills the list from the designer: the row member properties returned for the given
    ''' collection come first, then the column ones, each as an item whose Tag is the property. It
    ''' does nothing while myPrepare is True, when the designer is missing, or when the given
    ''' collection is Nothing or empty, and in those cases the current items stay in place.
    ''' </summary>
    Public Sub PrepareParserObjects(ByRef MyParserMemberProperties As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperties)
        'Abort if old data still present
        If myPrepare = True Then Exit Sub

        If mvarQueryDesigner Is Nothing Then Exit Sub
        If MyParserMemberProperties Is Nothing Then Exit Sub
        If MyParserMemberProperties.Count <= 0 Then Exit Sub

        'Re-load from query designer
        myPrepare = True
        ' The list is cleared only after all the guards pass, so a skipped load never empties it.
        Me.ListViewControl.Items.Clear()
        Dim mvarItem As System.Windows.Forms.ListViewItem
        Dim mvarTemp As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty
        Dim mvarList As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperties = Nothing
        mvarList = mvarQueryDesigner.GetRowMemberProperties(MyParserMemberProperties)
        If Not mvarList Is Nothing AndAlso mvarList.Count > 0 Then
            For Each mvarTemp In mvarList
                mvarItem = New System.Windows.Forms.ListViewItem
                mvarItem.Text = mvarTemp.DisplayName

                ' The second column is the axis name; a property on any other axis gets no axis
                ' sub item, so its filter text moves into the second column.
                Select Case mvarTemp.AxisIndex
                    Case Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.RowsAxis
                        mvarItem.SubItems.Add("Rows")
                    Case Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.ColumnsAxis
                        mvarItem.SubItems.Add("Columns")
                End Select

                ' The third column shows the filter expression only when the property has filter
                ' conditions, otherwise the localized not-set text; the fourth column always
                ' starts with that same not-set text.
                If mvarTemp.FilterConditions.Count > 0 Then
                    mvarItem.SubItems.Add(mvarTemp.FilterExpression)
                Else
                    mvarItem.SubItems.Add(My.Resources.CubePlayerLocalization.Z0008_FILTER_CONDITION_NOT_SET)
                End If

                'Reset distinct values
                mvarItem.SubItems.Add(My.Resources.CubePlayerLocalization.Z0008_FILTER_CONDITION_NOT_SET)

                'Show item
                mvarItem.ImageIndex = 30
                ' Lookups, write-back and the menu handlers all read this Tag, so it must be the
                ' ParserMemberProperty itself.
                mvarItem.Tag = mvarTemp
                Me.ListViewControl.Items.Add(mvarItem)
            Next
        End If
        mvarList = Nothing

        ' Column properties are appended after all the row ones, so the list is grouped by axis
        ' rather than interleaved.
        mvarList = mvarQueryDesigner.GetColumnMemberProperties(MyParserMemberProperties)
        If Not mvarList Is Nothing AndAlso mvarList.Count > 0 Then
            For Each mvarTemp In mvarList
                mvarItem = New System.Windows.Forms.ListViewItem
                mvarItem.Text = mvarTemp.DisplayName

                Select Case mvarTemp.AxisIndex
                    Case Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.RowsAxis
                        mvarItem.SubItems.Add("Rows")
                    Case Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.ColumnsAxis
                        mvarItem.SubItems.Add("Columns")
                End Select

                If mvarTemp.FilterConditions.Count > 0 Then
                    mvarItem.SubItems.Add(mvarTemp.FilterExpression)
                Else
                    mvarItem.SubItems.Add(My.Resources.CubePlayerLocalization.Z0008_FILTER_CONDITION_NOT_SET)
                End If

                'Reset distinct values
                mvarItem.SubItems.Add(My.Resources.CubePlayerLocalization.Z0008_FILTER_CONDITION_NOT_SET)

                'Show item
                mvarItem.ImageIndex = 30
                mvarItem.Tag = mvarTemp
                Me.ListViewControl.Items.Add(mvarItem)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Removes items whose key matches Hun, where an item's key is "(MP)||" followed by its
    ''' PropertyUniqueName; for example, a property with unique name "[P]" is removed when Hun is
    ''' "(MP)||[P]". When sender is another instance of this control, that instance's list is
    ''' changed, otherwise this one's. The event then reports ItemClearAll if the list ended empty,
    ''' otherwise ItemDeleted.
    ''' </summary>
    Public Sub OnMenuDelete_External(ByVal sender As Object, ByVal e As System.EventArgs, ByVal Hun As String)
        Dim MyLocalListView As System.Windows.Forms.ListView
        Dim MyUC As QueryDesignerMemberPropertyDataSource
        If TypeOf (sender) Is QueryDesignerMemberPropertyDataSource Then
            MyUC = DirectCast(sender, QueryDesignerMemberPropertyDataSource)
            MyLocalListView = MyUC.ListViewControl
        Else
            MyLocalListView = Me.ListViewControl
            MyUC = Me
        End If

        ' An empty list has nothing to remove, and no event is raised then.
        If MyLocalListView.Items Is Nothing Then Exit Sub
        If MyLocalListView.Items.Count <= 0 Then Exit Sub

        Dim MyItem As System.Windows.Forms.ListViewItem
        Dim MyProp As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty = Nothing


        'Delete selected item

        If MyLocalListView.SelectedItems.Count > -1 Then

            ' The match is by key across all items, whatever is currently selected.
            For Each MyItem In MyLocalListView.Items

                'Check if it's a property field selected
                Dim mvarMP As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty
                mvarMP = DirectCast(MyItem.Tag, Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)

                If Not TypeOf MyItem.Tag Is Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty Then
                    Continue For
                End If

                If "(MP)||" + mvarMP.PropertyUniqueName = Hun Then
                    MyLocalListView.Items.Remove(MyItem)
                End If
            Next
        End If

        'Refresh
        MyLocalListView.Refresh()

        'Update query designer
        If MyLocalListView.Items.Count = 0 Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemClearAll, Nothing)
        Else
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemDeleted, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Adds member properties from a key of four parts joined by ten pipe characters: dimension
    ''' unique name, hierarchy unique name, level unique name, then the property unique names joined
    ''' by "||". For example, "D||||||||||H||||||||||L||||||||||[L].[P1]||[L].[P2]" gives dimension
    ''' D, hierarchy H, level L and two properties. Items already attached to level L are removed
    ''' first, so the list holds only the latest set for that level.
    ''' </summary>
    Public Sub OnMenuAdd_External(ByVal sender As Object, ByVal e As System.EventArgs, ByVal Hun As String)
        Dim MyLocalListView As System.Windows.Forms.ListView
        Dim MyUC As QueryDesignerMemberPropertyDataSource
        If TypeOf (sender) Is QueryDesignerMemberPropertyDataSource Then
            MyUC = DirectCast(sender, QueryDesignerMemberPropertyDataSource)
            MyLocalListView = MyUC.ListViewControl
        Else
            MyLocalListView = Me.ListViewControl
            MyUC = Me
        End If

        If MyLocalListView.Items Is Nothing Then Exit Sub
        If MyLocalListView.Items.Count <= -1 Then Exit Sub

        'Drag item from tree to list view
        Dim MyLevelText As String = ""
        Dim MyDimText As String = ""
        Dim MyPropertyName As String = ""


        ' A key with any other number of parts is ignored and no event is raised.
        Dim subStrings() As String = Split(Hun, "||||||||||")
        If subStrings.Length = 4 Then
            MyPropertyName = subStrings(2)
            MyLevelText = subStrings(1)
            MyDimText = subStrings(0)
        Else
            'wrong format text passed / exit sub
            Exit Sub
        End If

        '------------------------------------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------
        'new code to treat member properties

        Dim MyMemberProperties As New GarroTix.Strings.CPStrings
        ' Empty entries, such as the one a trailing "||" leaves, are skipped.
        Dim TextMemberProperties() As String = Split(subStrings(3), "||")
        For Each s As String In TextMemberProperties
            If Not String.IsNullOrEmpty(s) Then
                MyMemberProperties.Add(s)
            End If
        Next

            '***************************************************************************************
            'MEMBER PROPERTY
            Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
            'collect level and dimension info
            Dim MyLocalParserMemberProperty As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty = Nothing
            Dim MyDim As Connectors.MSOlap80.AdomdInterop.Server.Dimension

            '1. Get level (as a member property has to be attached to levels
            MyDim = mvarQueryDesigner.Cube.DimensionFromUniqueName(MyDimText)

            Dim MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
            ' Finds the hierarchy whose unique name equals the second part and, inside it, the
            ' level whose unique name equals the third part. Only the first matching hierarchy is
            ' searched, and without a matching level the method returns with the list unchanged.
            For Each Hei As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In MyDim.Heirarchies
                If Hei.UniqueName = MyLevelText Then
                    MyHeirarchy = Hei
                    For Each Lev As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level In Hei.Levels
                        If Lev.UniqueName = MyPropertyName Then
                            MyLevel = Lev
                            Exit For
                        End If
                    Next
                    Exit For
                End If
            Next

            'Get member propertyName to drop
            If MyLevel Is Nothing Then Exit Sub

            'Delete the previously added property from here and add this one
            Dim MyItem As System.Windows.Forms.ListViewItem
            ' Drops the items whose property is attached to this level, so the new set replaces
            ' them instead of adding beside them.
            For Each MyItem In MyLocalListView.Items
                'Check if it's a property field selected
                Dim mvarMP As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty

                mvarMP = DirectCast(MyItem.Tag, Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)
                If Not TypeOf MyItem.Tag Is Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty Then
                    Continue For
                End If

                If mvarMP.LevelUniqueName = MyPropertyName Then
                    MyLocalListView.Items.Remove(MyItem)
                End If
            Next

            '------------------------------------------------------------------------
            'Now get the defined Member Properties by the users
            For Each s As String In MyMemberProperties
                ' Each name becomes a new level property of the found level, wrapped in a
                ' ParserMemberProperty. The item gets only name, text and Tag, with no axis or
                ' filter sub items and no image.
                Dim mvarLevelProperty As New GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelProperty(MyLevel)
                mvarLevelProperty.UniqueName = s

                'Extract the caption from the level property unique name
                Dim TempCaption As String = ""

                ' The caption is the last bracketed part of the unique name without its closing
                ' bracket. "[Customer].[City].[Population]" splits on "].[" into "[Customer",
                ' "City" and "Population]", and dropping the last character gives "Population". A
                ' name without "].[" is used whole, as is one whose last part is a single
                ' character.
                Dim sw() As String = Split(mvarLevelProperty.UniqueName.Trim, "].[")
                If sw.Length > 1 AndAlso (sw(sw.Length - 1).Length > 1) Then
                    TempCaption = sw(sw.Length - 1).Substring(0, sw(sw.Length - 1).Length - 1)
                Else
                    'There is only level and no property, this is a direct treeview key
                    TempCaption = mvarLevelProperty.UniqueName
                End If

                mvarLevelProperty.Name = TempCaption
                mvarLevelProperty.Caption = TempCaption
                Dim mvarParserMemberProperty As New Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty(mvarLevelProperty)

                Dim mvarItem As New System.Windows.Forms.ListViewItem
                mvarItem.Tag = mvarParserMemberProperty
                mvarItem.Name = TempCaption
                mvarItem.Text = TempCaption
                MyLocalListView.Items.Add(mvarItem)
            Next

        '------------------------------------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------

            MyLocalListView.Refresh()

            'Update query designer
            If MyLocalListView.Items.Count = 0 Then
                RaiseEvent PropertyChanged(Me, PropertyEnum.ItemClearAll, Nothing)
            Else
                RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Returns True when an item's Tag is exactly a ParserMemberProperty, not a derived type, with
    ''' the same PropertyUniqueName as the argument. String.Equals compares the names ordinally and
    ''' case-sensitively; an empty list gives False.
    ''' </summary>
    Public Function IsItemPresent(ByRef MyParserMemberProperty As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty) As Boolean
        If Me.ListViewControl.Items.Count <= 0 Then Return False

        Dim MyItem As System.Windows.Forms.ListViewItem
        Dim MyLocalParserMemberProperty As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty
        For Each MyItem In Me.ListViewControl.Items
            If Not MyItem.Tag Is Nothing Then

                If MyItem.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty) Then
                    MyLocalParserMemberProperty = DirectCast(MyItem.Tag, Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)
                    If MyLocalParserMemberProperty.PropertyUniqueName.Equals(MyParserMemberProperty.PropertyUniqueName) Then Return True
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Appends one item for a dropped ParserMemberProperty, ignoring Nothing and any object whose
    ''' type is not exactly that class. The item gets the axis column and the not-set filter text,
    ''' one sub item fewer than PrepareParserObjects adds. The event carries the property as its
    ''' data.
    ''' </summary>
    Public Sub DropItemOnListView(ByVal MyDataObject As Object)
        'Check if we have a document pointer
        If MyDataObject Is Nothing Then Exit Sub
        If MyDataObject.GetType IsNot GetType(Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty) Then Exit Sub

        'Add data to ListView item and add required ListViewItem to it
        Dim MyParser As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty = DirectCast(MyDataObject, Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)
        Dim MyItem As New System.Windows.Forms.ListViewItem

        MyItem.Text = MyParser.DisplayName

        Select Case MyParser.AxisIndex
            Case Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.RowsAxis
                MyItem.SubItems.Add("Rows")
            Case Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.ColumnsAxis
                MyItem.SubItems.Add("Columns")
        End Select

        'Just place filter conditions
        MyItem.SubItems.Add(My.Resources.CubePlayerLocalization.Z0008_FILTER_CONDITION_NOT_SET)

        MyItem.ImageIndex = 30
        MyItem.Tag = MyParser

        Me.ListViewControl.Items.Add(MyItem)
        Me.ListViewControl.Refresh()

        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, MyItem.Tag)
    End Sub
    ''' <summary>
    ''' Splits the list into two new collections by each Tag's AxisIndex, keeping list order. Both
    ''' out parameters are replaced even when the list is empty, and items on other axes or with
    ''' other Tag types are left out.
    ''' </summary>
    Public Sub GetParserMemberProperties(ByRef MyRowParserMemberProperties As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperties, ByRef MyColumnParserMemberProperties As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperties)
        MyRowParserMemberProperties = New Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperties
        MyColumnParserMemberProperties = New Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperties

        If Me.ListViewControl.Items.Count = 0 Then Exit Sub
        Dim MyLocalParserMemberProperty As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty
        For Each MyItem As System.Windows.Forms.ListViewItem In Me.ListViewControl.Items
            If (Not MyItem.Tag Is Nothing) AndAlso (MyItem.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)) Then
                MyLocalParserMemberProperty = DirectCast(MyItem.Tag, Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)
                Select Case MyLocalParserMemberProperty.AxisIndex
                    Case Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.RowsAxis
                        MyRowParserMemberProperties.Add(MyLocalParserMemberProperty)
                    Case Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.ColumnsAxis
                        MyColumnParserMemberProperties.Add(MyLocalParserMemberProperty)
                End Select
            End If
        Next
    End Sub
    ''' <summary>
    ''' Reconciles the list with the given collection and pushes the result to the designer, whose
    ''' row and column sets are cleared first. A list item is kept, in its current position, only if
    ''' its PropertyUniqueName appears in the argument, and it takes the argument's AxisIndex; other
    ''' items are dropped. An empty list, or a Nothing or empty argument, returns early with the
    ''' designer sets left cleared.
    ''' </summary>
    Public Sub ArrangeMemberProperties(ByRef MyParserMemberProperties As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperties)
        Dim MyParserMemberProperty As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty = Nothing

        'Delete the old properties from the query designer, recreate them and delete the items from the list view
        If Not mvarQueryDesigner Is Nothing Then
            mvarQueryDesigner.AddRowMemberProperties(Nothing)
            mvarQueryDesigner.AddColumnMemberProperties(Nothing)
        End If

        'Rearrange items in listview
        If Me.ListViewControl.Items.Count = 0 Then Exit Sub
        If MyParserMemberProperties Is Nothing Then Me.ListViewControl.Items.Clear() : Exit Sub
        If MyParserMemberProperties.Count <= 0 Then Me.ListViewControl.Items.Clear() : Exit Sub

        Dim MyLocalParserMemberProperty As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty = Nothing
        Dim MyNewMemberProperties As New Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperties

        'Gather all properties from the query designer and get them into an array that has the new order
        Dim PresentInNewList As Boolean
        Dim MyItem As System.Windows.Forms.ListViewItem
        ' The outer loop follows list order, so the kept properties keep their on-screen order;
        ' the argument's order only decides which ones stay.
        For Each MyItem In Me.ListViewControl.Items
            PresentInNewList = False
            For Each MyParserMemberProperty In MyParserMemberProperties
                If (Not MyItem.Tag Is Nothing) AndAlso (MyItem.Tag.GetType Is GetType(Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)) Then
                    MyLocalParserMemberProperty = DirectCast(MyItem.Tag, Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)
                    ' After Exit For, the inner loop variable still holds the matching entry of
                    ' the argument, which is where the new AxisIndex is read from below.
                    If MyParserMemberProperty.PropertyUniqueName.Equals(MyLocalParserMemberProperty.PropertyUniqueName) Then PresentInNewList = True : Exit For
                End If
            Next
            If PresentInNewList = True Then
                ' The list's own object is kept and only its axis is updated, so filters and the
                ' include flag already set on it survive the rearrange.
                MyLocalParserMemberProperty.AxisIndex = MyParserMemberProperty.AxisIndex
                MyNewMemberProperties.Add(MyLocalParserMemberProperty)
            End If
        Next

        'Clear list view, add new items acc. MyNewList
        Me.ListViewControl.Items.Clear()

        'Abort if there isn't anything else
        If MyNewMemberProperties Is Nothing Then Exit Sub
        If MyNewMemberProperties.Count <= 0 Then Exit Sub

        'Add items in order of AxisIndex
        For Each MyLocalParserMemberProperty In MyNewMemberProperties
            'Add new MyItem
            MyItem = New System.Windows.Forms.ListViewItem
            ' Uses the same four-column layout as PrepareParserObjects, now showing the updated
            ' axis.
            MyItem.Text = MyLocalParserMemberProperty.DisplayName

            Select Case MyLocalParserMemberProperty.AxisIndex
                Case Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.RowsAxis
                    MyItem.SubItems.Add("Rows")
                Case Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.ColumnsAxis
                    MyItem.SubItems.Add("Columns")
            End Select

            If MyLocalParserMemberProperty.FilterConditions.Count > 0 Then
                MyItem.SubItems.Add(MyLocalParserMemberProperty.FilterExpression)
            Else
                MyItem.SubItems.Add(My.Resources.CubePlayerLocalization.Z0008_FILTER_CONDITION_NOT_SET)
            End If

            'Reset distinct values
            MyItem.SubItems.Add(My.Resources.CubePlayerLocalization.Z0008_FILTER_CONDITION_NOT_SET)

            'Show item
            MyItem.ImageIndex = 30
            MyItem.Tag = MyLocalParserMemberProperty
            Me.ListViewControl.Items.Add(MyItem)

        Next

        ' Write-back reads the rebuilt list, so the designer receives exactly the kept properties,
        ' split into row and column sets.
        If Not mvarQueryDesigner Is Nothing Then
            Dim MyRowMP As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperties = Nothing
            Dim MyColMP As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperties = Nothing
            GetParserMemberProperties(MyRowMP, MyColMP)
            Me.mvarQueryDesigner.AddRowMemberProperties(MyRowMP)
            mvarQueryDesigner.AddColumnMemberProperties(MyColMP)
        End If
    End Sub
    ''' <summary>
    ''' Empties the list and, unless MyFireEvents is False, raises ItemClearAll. An already empty
    ''' list is left alone with no event, and any exception is swallowed.
    ''' </summary>
    Friend Sub ClearAllItems(Optional ByVal MyFireEvents As Boolean = True)

        Try
            If Me.ListViewControl.Items.Count > 0 Then
                Me.ListViewControl.Items.Clear()
                Me.ListViewControl.Refresh()

                If MyFireEvents Then
                    RaiseEvent PropertyChanged(Me, PropertyEnum.ItemClearAll, Nothing)
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Overridden subs"
    ''' <summary>
    ''' Gives the list view ImageList16 as its small image list, which the ImageIndex set on each
    ''' item selects from.
    ''' </summary>
    Public Overrides Sub InitialiseControlState()

        Me.ListViewControl.SmallImageList = Me.ImageList16
    End Sub
    ''' <summary>
    ''' After the base layout, splits the list width 40/20/40 across the first three columns; a list
    ''' 500 pixels wide gets columns of 200, 100 and 200. Any further column keeps its width.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)
        If Not Me.ListViewControl Is Nothing AndAlso Me.ListViewControl.Columns.Count > 0 Then
            Me.ListViewControl.Columns(0).Width = CInt(Me.ListViewControl.Width * 0.4)
            Me.ListViewControl.Columns(1).Width = CInt(Me.ListViewControl.Width * 0.2)
            Me.ListViewControl.Columns(2).Width = CInt(Me.ListViewControl.Width * 0.4)
        End If
    End Sub

    ''' <summary>
    ''' Records the item under the pointer for the menu handlers and decides which popup entries are
    ''' usable, starting with all of them disabled. While the parent is busy, or when the click
    ''' misses an item or hits one without a Tag, the stored item stays Nothing and ItemSelected
    ''' carries Nothing. Otherwise delete, include and the moves allowed by the item's position are
    ''' enabled.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        'Check for user clicking on a sub item or on space in listview
        mvarSelectedItem = Nothing

        Dim MySelectedItem As System.Windows.Forms.ListViewItem = NodeHitTest(e.X, e.Y)
        Dim MySelectedItemTag As Object
        Dim MyItemTagType As Type

        'Reset popup menu
        menuAddFilterCondition.Enabled = False
        menuEditFilterCondition.Enabled = False
        menuRemoveFilterCondition.Enabled = False
        menuDelete.Enabled = False
        menuMoveUp.Enabled = False
        menuMoveDown.Enabled = False
        menuIncludeInMeasure.Enabled = False

        'Abort if Control Panel is chewing resources
        If Me.IsCPParentBusy Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, Nothing)
            Exit Sub
        End If

        'Abort if nothing is being selected
        If MySelectedItem Is Nothing Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, Nothing)
            Exit Sub
        Else
            MySelectedItemTag = MySelectedItem.Tag
            If MySelectedItemTag Is Nothing Then
                RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, Nothing)
                Exit Sub
            End If

            'Copy MySelectedItem to global variable if not nothing
            mvarSelectedItem = MySelectedItem

            MyItemTagType = MySelectedItemTag.GetType

            'Populate menu according to current item type
            If Me.ListViewControl.Items.Count > 0 Then menuDelete.Enabled = True

            'Enable moving option if not first/ last item
            If MySelectedItem.Index > 0 Then menuMoveUp.Enabled = True
            ' With 3 items, index 0 can only move down, index 2 only up, and index 1 both ways.
            If MySelectedItem.Index < (Me.ListViewControl.Items.Count - 1) Then menuMoveDown.Enabled = True

            'Enable include measure
            menuIncludeInMeasure.Enabled = True

            ' Add is offered only while the property has no conditions, and edit and remove only
            ' once it has some. A Tag of any other type leaves the filter entries disabled and
            ' raises no ItemSelected.
            If MyItemTagType Is GetType(Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty) Then
                menuAddFilterCondition.Enabled = (DirectCast(MySelectedItemTag, Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)).FilterConditions.Count = 0
                menuEditFilterCondition.Enabled = (DirectCast(MySelectedItemTag, Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)).FilterConditions.Count > 0
                menuRemoveFilterCondition.Enabled = (DirectCast(MySelectedItemTag, Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)).FilterConditions.Count > 0
                menuIncludeInMeasure.Checked = (DirectCast(MySelectedItemTag, Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)).IncludeInMeasure

                RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, MySelectedItemTag)
            End If
        End If
    End Sub
    Protected Overrides Sub OnListViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub
    ''' <summary>
    ''' A right-button release shows the popup at the pointer, converting list coordinates to screen
    ''' coordinates; the entries' enabled state comes from the mouse down just before.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            'Show popup menu
            Dim MyPt As New System.Drawing.Point(e.X, e.Y)
            PopupMenu.Show(Me.ListViewControl.PointToScreen(MyPt))
        End If
    End Sub
    Protected Overrides Sub OnListViewtemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)

    End Sub
    ''' <summary>
    ''' Fetches the data in the format picked during drag over; DropItemOnListView then checks the
    ''' object's type again.
    ''' </summary>
    Protected Overrides Sub OnListViewDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        DropItemOnListView(e.Data.GetData(mvarFormatString))
    End Sub
    ''' <summary>
    ''' Allows a drop only when dragging is allowed and the data offers exactly one format named
    ''' with the full type name of ParserMemberProperty. In that case the effect is Copy and the
    ''' name is kept for the drop. With more than one format, the method returns without setting the
    ''' effect, and the stored format stays empty.
    ''' </summary>
    Protected Overrides Sub OnListViewDragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        'Only allow if stuff is out of tree view
        mvarFormatString = ""
        If Not mvarAllowDragDrop Then e.Effect = DragDropEffects.None : Exit Sub

        If mvarAllowDragDrop Then
            Dim subFormats() As String = e.Data.GetFormats
            Dim MyFormat As String = ""
            mvarFormatString = ""
            If subFormats IsNot Nothing Then
                If subFormats.Length > 1 Then
                    'Allow dropping of 1 data format type only!!! 
                    Exit Sub
                End If
                ' With at most one format left at this point, the concatenating loop yields just
                ' that format's name.
                For i As Integer = subFormats.GetLowerBound(0) To subFormats.GetUpperBound(0)
                    MyFormat = MyFormat + subFormats(i)
                Next
                mvarFormatString = MyFormat
                Select Case MyFormat
                    Case GetType(Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty).FullName
                        e.Effect = DragDropEffects.Copy
                    Case Else
                        e.Effect = DragDropEffects.None
                End Select
            End If
        End If
    End Sub
#End Region

#Region "Select member property filter members"
    ''' <summary>
    ''' Handles both add and edit, and needs a hit item whose Tag is exactly a ParserMemberProperty,
    ''' a designer with a cube, and a level found by the property's LevelUniqueName. Answering No to
    ''' the prompt fills the form's list with the level's distinct values of the property; answering
    ''' Yes gives the form an empty list. After an OK, the item's columns are rebuilt and
    ''' FilterAdded is raised, for add and edit alike.
    ''' </summary>
    Private Sub OnMenuAddFilterCondition(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuAddFilterCondition.Click, menuEditFilterCondition.Click

        'Get parser property
        If mvarSelectedItem Is Nothing Then Exit Sub

        If mvarSelectedItem.Tag.GetType IsNot GetType(Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty) Then Exit Sub
        If mvarQueryDesigner Is Nothing Then Exit Sub
        If mvarQueryDesigner.Cube Is Nothing Then Exit Sub

        Dim MyParserMemberProperty As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty = DirectCast(mvarSelectedItem.Tag, Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)

        'Get member property and create list with assigned member properties
        'Variables to catch the return data
        Dim MyLevel As Connectors.MSOlap80.AdomdInterop.Server.Level = mvarQueryDesigner.Cube.LevelFromUniqueName(MyParserMemberProperty.LevelUniqueName)
        If MyLevel Is Nothing Then Exit Sub

        Dim MyList As StringCollection
        If MessageBox.Show(My.Resources.CubePlayerLocalization.Z0045_LOAD_FROM_EXCEL + "?" + vbCrLf, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
            'Get values from member property
            MyList = MyLevel.DistinctLevelPropertyValues(MyParserMemberProperty.Name, 0)
        Else
            MyList = New StringCollection
        End If

        Dim MyForm As New FormSelectMemberPropertyFilter(MyParserMemberProperty)
        MyForm.MemberPropertyList = MyList
        MyForm.ImageList16 = Me.ImageList16
        MyForm.SetButtonIcons()
        MyForm.ShowDialog(Me)

        If MyForm.DialogOk Then
            'Add and edit option
            'Update listview item
            mvarSelectedItem.SubItems.Clear()
            mvarSelectedItem.Text = MyParserMemberProperty.DisplayName

            Select Case MyParserMemberProperty.AxisIndex
                Case Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.RowsAxis
                    mvarSelectedItem.SubItems.Add("Rows")
                Case Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.ColumnsAxis
                    mvarSelectedItem.SubItems.Add("Columns")
            End Select

            If MyParserMemberProperty.FilterConditions.Count > 0 Then
                ' The third column takes the form's FilterExpression, not the property's own, and
                ' the rebuilt item has no fourth column.
                mvarSelectedItem.SubItems.Add(MyForm.FilterExpression)
            Else
                mvarSelectedItem.SubItems.Add(My.Resources.CubePlayerLocalization.Z0008_FILTER_CONDITION_NOT_SET)
            End If

            RaiseEvent PropertyChanged(Me, PropertyEnum.FilterAdded, MyParserMemberProperty)
        End If

        ' The form is closed and disposed whether or not the dialog was confirmed, and this
        ' control is then brought back to the front.
        MyForm.SendToBack()
        MyForm.Close()
        MyForm.Dispose()
        MyForm = Nothing
        Me.BringToFront()
    End Sub
    ''' <summary>
    ''' Removes the list's selected items, which can differ from the item hit by the last mouse
    ''' down, and raises ItemDeleted even when nothing was selected.
    ''' </summary>
    Private Sub OnMenuDelete(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuDelete.Click
        If Me.ListViewControl.Items Is Nothing Then Exit Sub
        If Me.ListViewControl.Items.Count <= 0 Then Exit Sub

        'Delete selected item
        If Me.ListViewControl.SelectedItems.Count > 0 Then
            Dim MyItem As System.Windows.Forms.ListViewItem
            For Each MyItem In Me.ListViewControl.SelectedItems
                Me.ListViewControl.Items.Remove(MyItem)
            Next
        End If

        'Refresh
        Me.ListViewControl.Refresh()

        'Update query designer
        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemDeleted, Nothing)
    End Sub
    Private Sub OnMenuMoveDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuMoveDown.Click
        MoveUpDown(False)
    End Sub
    Private Sub OnMenuMoveUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuMoveUp.Click
        MoveUpDown(True)
    End Sub
    ''' <summary>
    ''' Clears all filter conditions of the hit item's property and rebuilds its columns with the
    ''' not-set text; this is reported as FilterAdded, the same kind used for adding and editing.
    ''' </summary>
    Private Sub OnMenuRemoveFilterCondition(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuRemoveFilterCondition.Click
        If mvarSelectedItem Is Nothing Then Exit Sub
        If mvarSelectedItem.Tag.GetType IsNot GetType(Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty) Then Exit Sub
        If mvarQueryDesigner Is Nothing Then Exit Sub
        If mvarQueryDesigner.Cube Is Nothing Then Exit Sub

        Dim MyParserMemberProperty As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty = DirectCast(mvarSelectedItem.Tag, Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)
        If MyParserMemberProperty.FilterConditions.Count > 0 Then MyParserMemberProperty.FilterConditions.Clear()

        mvarSelectedItem.SubItems.Clear()
        mvarSelectedItem.Text = MyParserMemberProperty.DisplayName

        Select Case MyParserMemberProperty.AxisIndex
            Case Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.RowsAxis
                mvarSelectedItem.SubItems.Add("Rows")
            Case Connectors.MSOlap80.AdomdInterop.Parser.ParserAxisIndex.ColumnsAxis
                mvarSelectedItem.SubItems.Add("Columns")
        End Select

        mvarSelectedItem.SubItems.Add(My.Resources.CubePlayerLocalization.Z0008_FILTER_CONDITION_NOT_SET)

        RaiseEvent PropertyChanged(Me, PropertyEnum.FilterAdded, MyParserMemberProperty)
    End Sub
    ''' <summary>
    ''' Flips IncludeInMeasure on the hit item's property; the menu's Checked mark catches up at the
    ''' next mouse down, and the change is reported as FilterAdded with the property.
    ''' </summary>
    Private Sub OnMenuIncludeInMeasure(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuIncludeInMeasure.Click

        'Get parser property
        If mvarSelectedItem Is Nothing Then Exit Sub
        If mvarSelectedItem.Tag.GetType IsNot GetType(Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty) Then Exit Sub
        If mvarQueryDesigner Is Nothing Then Exit Sub
        If mvarQueryDesigner.Cube Is Nothing Then Exit Sub

        Dim MyParserMemberProperty As Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty = DirectCast(mvarSelectedItem.Tag, Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)

        'Toggle state
        MyParserMemberProperty.IncludeInMeasure = Not MyParserMemberProperty.IncludeInMeasure

        RaiseEvent PropertyChanged(Me, PropertyEnum.FilterAdded, MyParserMemberProperty)
    End Sub
#End Region

#Region "Move up/ down"
    ''' <summary>
    ''' Moves the single selected item one place by cloning it, removing the original and inserting
    ''' the clone at the neighbouring index; any other selection count does nothing. Moving item 2
    ''' up inserts at 1. Moving it down inserts at 3 of the shortened list, which puts it after the
    ''' item that followed it. The menu entries are only enabled away from the first and last
    ''' positions.
    ''' </summary>
    Private Sub MoveUpDown(ByVal MoveUp As Boolean)
        If Me.ListViewControl.SelectedItems.Count <> 1 Then Exit Sub

        Dim cloned As Object = Me.ListViewControl.SelectedItems(0).Clone
        Dim deletedindex As Integer = Me.ListViewControl.SelectedItems(0).Index
        Me.ListViewControl.Items.Remove(Me.ListViewControl.SelectedItems(0))

        If MoveUp Then
            Me.ListViewControl.Items.Insert(deletedindex - 1, DirectCast(cloned, System.Windows.Forms.ListViewItem))
        Else
            Me.ListViewControl.Items.Insert(deletedindex + 1, DirectCast(cloned, System.Windows.Forms.ListViewItem))
        End If

        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemMoved, Nothing)
    End Sub
#End Region

#Region "Localization"
    ''' <summary>
    ''' Replaces the menu and column header texts with localized resources, overwriting the fixed
    ''' captions from PreparePopupMenu. Any exception is swallowed, which leaves the failing text
    ''' and those after it unchanged.
    ''' </summary>
    Public Sub ResetLocalization()
        Try


            menuAddFilterCondition.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_ADD_FILTER_CONDITION
            menuEditFilterCondition.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_EDIT_FILTER_CONDITION
            menuRemoveFilterCondition.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_REMOVE_FILTER_CONDITION
            menuDelete.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_DELETE
            menuMoveUp.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MOVE_UP
            menuMoveDown.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MOVE_DOWN
            menuIncludeInMeasure.Text = My.Resources.CubePlayerLocalization.MENU_INCLUDE_AS_MEASURE


            PropertyName.Text = My.Resources.CubePlayerLocalization.COLUMN_HEADER_NAME
            PropertyAppliesTo.Text = My.Resources.CubePlayerLocalization.COLUMN_HEADER_APPLIES_TO
            PropertyFilterConditions.Text = My.Resources.CubePlayerLocalization.COLUMN_HEADER_FILTER_CONDITION
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Creates the menu items with fixed captions and adds them to PopupMenu in this order: the
    ''' three filter entries, a separator, delete, a separator, move up, move down and include. The
    ''' items must exist before OnListViewMouseDown sets their Enabled state. Images are assigned
    ''' only when ImageList16 holds images, taken from fixed indices 28, 34 and 35.
    ''' </summary>
    Public Overrides Sub PreparePopupMenu()

        'Build up popup menu
        menuAddFilterCondition = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_ADD)
        menuEditFilterCondition = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_EDIT)
        menuRemoveFilterCondition = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_REMOVE)
        menuDelete = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_DELETE)
        menuMoveUp = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_MOVE_UP)
        menuIncludeInMeasure = New System.Windows.Forms.ToolStripMenuItem("Include as Measure")
        menuMoveDown = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_MOVE_DOWN)

        PopupMenu.Items.Add(menuAddFilterCondition)
        PopupMenu.Items.Add(menuEditFilterCondition)
        PopupMenu.Items.Add(menuRemoveFilterCondition)
        PopupMenu.Items.Add(New ToolStripSeparator)
        PopupMenu.Items.Add(menuDelete)
        PopupMenu.Items.Add(New ToolStripSeparator)
        PopupMenu.Items.Add(menuMoveUp)
        PopupMenu.Items.Add(menuMoveDown)
        PopupMenu.Items.Add(menuIncludeInMeasure)

        If ImageList16 Is Nothing Then Exit Sub
        If ImageList16.Images.Count <= 0 Then Exit Sub

        'Set fixed images
        menuDelete.Image = ImageList16.Images(28)
        menuMoveUp.Image = ImageList16.Images(34)
        menuMoveDown.Image = ImageList16.Images(35)

    End Sub
#End Region


#Region "CPParentForm stuff"
    ''' <summary>
    ''' Parent form consulted by IsCPParentBusy; while it is Nothing, the control never reports
    ''' busy.
    ''' </summary>
    Public Property CPParentForm() As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
        Get
            Return mvarCPParentForm
        End Get
        Set(ByVal value As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource)
            mvarCPParentForm = value
        End Set
    End Property
    Dim mvarCPParentForm As Forms.MSOlap80.InteropAdomd.FormQueryDesignerSource
    ''' <summary>
    ''' True only when the parent form and its results table source are both set and that source,
    ''' cast to CubePlayerTableSource, reports IsQuery2000Busy. A missing parent or source, or any
    ''' exception including a failed cast, gives False.
    ''' </summary>
    Public ReadOnly Property IsCPParentBusy() As Boolean
        Get
            Try
                If Me.CPParentForm Is Nothing Then
                ElseIf Me.CPParentForm.CubePlayerResultsTableSource Is Nothing Then
                Else
                    If CType(CPParentForm.CubePlayerResultsTableSource, CubePlayerTableSource).IsQuery2000Busy Then
                        Return True
                    End If
                End If
            Catch ex As Exception

            End Try
            Return False
        End Get
    End Property
#End Region

    Public Sub Blj()

    End Sub

End Class
End Namespace
