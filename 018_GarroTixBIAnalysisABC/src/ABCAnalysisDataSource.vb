' Shows a list of OLAP members or measures for an ABC analysis parameter and reports every change
' to listeners through the PropertyChanged event. Items get into the list in two ways: dragged in
' one at a time, or loaded all at once from the parameter by PrepareParserObjects. Both ways go
' through DropItemOnListView, where DataType decides which server type is accepted.
' GetParserObjects reads the list back out in display order. PreparePopupMenu must run before the
' mouse handlers, because they enable and disable its menu items. DragOver stores the accepted
' format in mvarFormatString, and DragDrop reads it back from there.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop


Public Class ABCAnalysisDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.DataAreaSource

    ''' <summary>
    ''' Values carried by PropertyChanged. The listener names share numbers with the item values, so
    ''' for example OnAdd and ItemAdded compare equal.
    ''' </summary>
    Public Enum PropertyEnum
        ItemAdded = 0
        ItemDeleted = 1
        ItemSelected = 2
        ItemMoved = 3
        Properties = 4
        StatusInfo = 5
        ItemClearAll = 6
        ' The names the result source listens for: the same add, delete and clear, and the
        ' settings changes it is told of.
        OnAdd = ItemAdded
        OnRemove = ItemDeleted
        OnClear = ItemClearAll
        ''' <summary>
        ''' The settings values start at 7 so they never clash with the item values 0 to 6. Nothing
        ''' in this class raises them.
        ''' </summary>
        MinimumCoverageChange = 7
        ShowLabelChange = 8
        AddSegmentsChange = 9
        DisplayWhenChange = 10
        AutoCaptureChange = 11
    End Enum

    ''' <summary>
    ''' MyData carries the clicked item's Tag for ItemSelected and Properties. Every other event
    ''' raised here passes Nothing.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByVal MySender As ABCAnalysisDataSource, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)

    ''' <summary>
    ''' Supplies the cube and the member lists for PrepareParserObjects. Only the second constructor
    ''' sets it.
    ''' </summary>
    Private mvarABCAnalysisParameter As ABCAnalysisParameter
    ''' <summary>
    ''' Decides which server object type DropItemOnListView accepts and which member list
    ''' PrepareParserObjects loads.
    ''' </summary>
    Private mvarDataType As DataTypeEnum
    ''' <summary>
    ''' Checked in DragOver. Every mouse-down in the list clears it, so it has to be set to True
    ''' again before a drop is accepted.
    ''' </summary>
    Private mvarAllowDragDrop As Boolean
    Public Event PropertyChanged As PropertyChangeHandler

    Friend WithEvents menuDelete As ToolStripMenuItem
    Friend WithEvents menuSelectAll As ToolStripMenuItem
    Friend WithEvents menuMoveUp As ToolStripMenuItem
    Friend WithEvents menuMoveDown As ToolStripMenuItem
    Friend WithEvents menuProperties As ToolStripMenuItem
    ''' <summary>
    ''' The Tag of the item hit by the last mouse-down, or Nothing if no item was hit. The
    ''' Properties menu sends it to listeners.
    ''' </summary>
    Private mvarSelectedItem As Object
    ''' <summary>
    ''' Written by DragOver and read by DragDrop to pull the dragged object out of the data. Each
    ''' DragOver starts by resetting it to empty.
    ''' </summary>
    Private mvarFormatString As String ' required for drag drop

    ''' <summary>
    ''' Leaves the parameter as Nothing, so PrepareParserObjects returns without loading anything.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        mvarFormatString = ""

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' With the default Undefined type, DropItemOnListView adds nothing and the mouse-down handler
    ''' exits early.
    ''' </summary>
    Public Sub New(ByRef MyABCAnalysisParameter As ABCAnalysisParameter, Optional ByVal myDataType As DataTypeEnum = DataTypeEnum.Undefined)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        mvarFormatString = ""

        mvarABCAnalysisParameter = MyABCAnalysisParameter
        mvarDataType = myDataType

        If Not mvarTooltip Is Nothing Then
            mvarTooltip = Nothing
        End If
        ' temporary tooltips (will have the list view handle initially)
        mvarTooltip = New GarroTix.Common.Tooltips(Me.ListViewControl.Handle.ToInt32(), "", True, 1000, True, System.Drawing.Color.SteelBlue, System.Drawing.Color.White)

    End Sub

    ''' <summary>
    ''' Builds the menu with English captions, which ResetLocalization can replace later. Icons are
    ''' taken from fixed positions in ImageList16, and only when that list exists and holds images.
    ''' </summary>
    Public Overrides Sub PreparePopupMenu()
        Me.menuDelete = New ToolStripMenuItem("Delete")
        Me.menuSelectAll = New ToolStripMenuItem("Select all")
        Me.menuMoveUp = New ToolStripMenuItem("Move up")
        Me.menuMoveDown = New ToolStripMenuItem("Move down")
        Me.menuProperties = New ToolStripMenuItem("Properties")

        Me.PopupMenu.Items.Add(Me.menuDelete)
        Me.PopupMenu.Items.Add(Me.menuSelectAll)
        Me.PopupMenu.Items.Add(New ToolStripSeparator())
        Me.PopupMenu.Items.Add(Me.menuMoveUp)
        Me.PopupMenu.Items.Add(Me.menuMoveDown)
        Me.PopupMenu.Items.Add(New ToolStripSeparator())
        Me.PopupMenu.Items.Add(Me.menuProperties)

        If Me.ImageList16 Is Nothing Then Exit Sub
        If Me.ImageList16.Images.Count <= 0 Then Exit Sub

        'was throwing an exception on empty images list 

        Me.menuDelete.Image = Me.ImageList16.Images(28)
        Me.menuMoveUp.Image = Me.ImageList16.Images(34)
        Me.menuMoveDown.Image = Me.ImageList16.Images(35)
        Me.menuProperties.Image = Me.ImageList16.Images(30)

    End Sub

#Region "Properties"
    ''' <summary>
    ''' Returns the live item collection. Changes made through it raise no PropertyChanged.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property DataItems() As ListView.ListViewItemCollection
        Get
            Return Me.ListViewControl.Items
        End Get
    End Property

    ''' <summary>
    ''' Browsable(False) keeps this property out of the designer's property grid.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property AllowDragDrop() As Boolean
        Get
            Return mvarAllowDragDrop
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowDragDrop = Value
        End Set
    End Property

    'now used in Datasources as well
    Public ReadOnly Property DataType() As DataTypeEnum
        Get
            Return mvarDataType
        End Get
    End Property


    Public ReadOnly Property ABCAnalysisParameter() As ABCAnalysisParameter
        Get
            Return mvarABCAnalysisParameter
        End Get
    End Property

    ''' <summary>
    ''' Type checks use GetType Is, so only the exact Member or Measure type is accepted and
    ''' subclasses are ignored. Dimension and Filter lists take members, Measure lists take
    ''' measures, and any other pairing adds nothing. The method does not check for duplicates.
    ''' ItemAdded is raised only when MyFireEvent is True and the item count actually grew.
    ''' </summary>
    Friend Sub DropItemOnListView(ByVal MyDataObject As Object, Optional ByVal MyFireEvent As Boolean = True)

        If MyDataObject Is Nothing Then Exit Sub
        ' The count is kept so that a call which adds nothing raises no event.
        Dim MyCountBefore As Integer = Me.ListViewControl.Items.Count

        Select Case mvarDataType

            Case DataTypeEnum.BIAStatic
                Exit Sub

            Case DataTypeEnum.Dimension, DataTypeEnum.Filter

                If MyDataObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                    Dim myMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = CType(MyDataObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                    Dim MyIndex As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
                    ' Calculated members get a different icon index from regular members.
                    If myMember.IsCalculatedMember Then
                        MyIndex = 34
                    Else
                        MyIndex = 33
                    End If

                    Dim MyItem As New ListViewItem()
                    MyItem.ImageIndex = MyIndex
                    ' For a hierarchy captioned "Region" and a member captioned "North", the text
                    ' becomes "(H - Region) North".
                    MyItem.Text = "(H - " & CType(myMember.Heirarchy, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseOlapElement).Caption & ") " & CType(myMember, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseMember).MemberCaption
                    MyItem.Tag = myMember

                    Me.ListViewControl.Items.Add(MyItem)
                End If

            Case DataTypeEnum.Measure
                If MyDataObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
                    Dim myMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = CType(MyDataObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                    Dim MyIndex As GarroTix.Controls.MSOlap80.AdomdControlBase.OlapIcons16
                    ' Calculated measures get a different icon index from regular measures.
                    If myMeasure.IsCalculatedMember Then
                        MyIndex = 31
                    Else
                        MyIndex = 30
                    End If

                    Dim MyItem As New ListViewItem()
                    MyItem.ImageIndex = MyIndex
                    MyItem.Text = CType(myMeasure, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.BaseMember).MemberCaption
                    MyItem.Tag = myMeasure

                    Me.ListViewControl.Items.Add(MyItem)
                End If

            Case Else
                Exit Sub

        End Select

        ' fire event
        If MyFireEvent AndAlso Me.ListViewControl.Items.Count > MyCountBefore Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, Nothing)
        End If

    End Sub

    Friend Function IsItemPresent(ByRef MyMemberSource As ABCAnalysisDataSource) As Boolean
        ' function to determine that the objects in the current list (DataArea) 
        ' are the same as those in the datasource 
        ' to decided whether the SOURCE can be cleared
        ' checks are based on the UniqueName (or Caption in Level01 Calculated Members)
        Return False
    End Function

    ''' <summary>
    ''' Returns True if any Member tag in the list matches the ObjectID or, failing that, the
    ''' UniqueName. Both comparisons are case-sensitive. Measure tags are never compared, and an
    ''' empty list returns False.
    ''' </summary>
    Friend Function IsItemPresent(ByVal MyObjectID As String, ByVal MyUniqueName As String) As Boolean
        Dim IsAddItem As Boolean = True
        If Me.ListViewControl.Items.Count > 0 Then
            Dim MyItem As ListViewItem
            For Each MyItem In Me.ListViewControl.Items
                If MyItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                    If CType(MyItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).ObjectID.Equals(MyObjectID) Then
                        ' this item not required
                        Return True
                    End If
                    If CType(MyItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName.Equals(MyUniqueName) Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' A Nothing argument counts as present, which leads a caller to skip it. Matching is by
    ''' dimension and hierarchy unique names, compared in upper case. So a different member of the
    ''' same hierarchy also counts as present: with "[Geo].[Region].[North]" in the list,
    ''' "[Geo].[Region].[South]" returns True.
    ''' </summary>
    Friend Function IsItemPresent(ByRef MyOlapItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) As Boolean
        ' function to determine that the dimension in this member is already present in the listview
        If MyOlapItem Is Nothing Then Return True

        If Me.ListViewControl.Items.Count > 0 Then
            For Each lvItem As System.Windows.Forms.ListViewItem In Me.ListViewControl.Items
                If Not lvItem.Tag Is Nothing Then

                    ' which Dimension
                    If lvItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then

                        Dim MemObj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = CType(lvItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                        ' test for Heirachry 
                        If MemObj.Dimension.UniqueName.ToUpper.Equals(MyOlapItem.Dimension.UniqueName.ToUpper) AndAlso _
                           MemObj.Heirarchy.UniqueName.ToUpper.Equals(MyOlapItem.Heirarchy.UniqueName.ToUpper) Then
                            Return True
                        End If
                    End If

                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True whenever the list holds any item at all, whatever measure is passed and
    ''' whatever type the items are.
    ''' </summary>
    Friend Function IsItemPresent(ByRef MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) As Boolean
        If Me.ListViewControl.Items.Count > 0 Then
            ' already one measure is present have to decide on which to delete
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Loads the parameter's members for the current DataType. Each one goes through
    ''' DropItemOnListView with events off, so no ItemAdded is raised. The list is not cleared
    ''' first, so a second call adds the same objects again. Objects that are invalid or have no
    ''' server object are skipped.
    ''' </summary>
    Friend Sub PrepareParserObjects()
        ' called to prepare content because of external requirements
        If mvarABCAnalysisParameter Is Nothing Then Exit Sub
        If mvarABCAnalysisParameter.Cube Is Nothing Then Exit Sub

        Dim MyParserObjects As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects = Nothing
        ' Undefined matches no case, so MyParserObjects stays Nothing and the method exits at the
        ' check below.
        Select Case DataType
            Case DataTypeEnum.Dimension
                MyParserObjects = mvarABCAnalysisParameter.GetMemberMembers()

            Case DataTypeEnum.Filter
                MyParserObjects = mvarABCAnalysisParameter.GetFilterMembers()

            Case DataTypeEnum.Measure
                MyParserObjects = mvarABCAnalysisParameter.GetMeasureMembers()

            Case DataTypeEnum.BIAStatic
                Exit Sub
        End Select

        If MyParserObjects Is Nothing Then Exit Sub

        If MyParserObjects.Count <= 0 Then Exit Sub

        ' drop the objects in the list
        For Each MyParserObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject In MyParserObjects
            If MyParserObject.IsValidObject AndAlso Not MyParserObject.ServerObject Is Nothing Then
                DropItemOnListView(MyParserObject.ServerObject, False)
            End If
        Next

    End Sub

#End Region


    ''' <summary>
    ''' This image list is the one the ImageIndex values set in DropItemOnListView refer to.
    ''' </summary>
    Public Overrides Sub InitialiseControlState()
        ' initialises that controls (visible and function related) based on the SHOW SETTINGS
        Me.ListViewControl.SmallImageList = ImageList16Olap
    End Sub

    ''' <summary>
    ''' Wraps each Tag in a ParserObject and keeps the valid ones, in list order. Moving items up or
    ''' down therefore changes the order returned. An empty list, or one with no valid items,
    ''' returns Nothing rather than an empty collection, so callers must check for Nothing.
    ''' </summary>
    Public Function GetParserObjects() As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects
        ' iterates the content and returns the objects
        If Me.ListViewControl.Items.Count = 0 Then Return Nothing

        Dim MyObjects As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(True, True)

        For Each ListItem As System.Windows.Forms.ListViewItem In Me.ListViewControl.Items
            If Not ListItem.Tag Is Nothing Then
                Dim MyParserObject As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject(ListItem.Tag)
                If MyParserObject.IsValidObject Then
                    ' add to the list of parser objects
                    MyObjects.Add(MyParserObject)
                End If
            End If
        Next


        If MyObjects.Count > 0 Then
            Return MyObjects
        Else
            Return Nothing
        End If


    End Function

#Region "Eventhandling"


    ''' <summary>
    ''' Works only when exactly one item is selected. The index is read before Remove, because a
    ''' removed ListViewItem reports index -1. A clone is inserted one place up or down. Example:
    ''' the item at index 2 moved up is removed and its clone inserted at index 1. The mouse-down
    ''' handler enables Move up only for index above 0 and Move down only below the last index.
    ''' </summary>
    Private Sub MoveUpDown(ByVal MoveUp As Boolean)
        If Me.ListViewControl.SelectedItems.Count <> 1 Then Exit Sub

        Dim MyClone = Me.ListViewControl.SelectedItems(0).Clone
        Dim MyIndex As Integer = Me.ListViewControl.SelectedItems(0).Index

        Me.ListViewControl.Items.Remove(Me.ListViewControl.SelectedItems(0))
        If MoveUp Then
            Me.ListViewControl.Items.Insert(MyIndex - 1, MyClone)
        Else
            Me.ListViewControl.Items.Insert(MyIndex + 1, MyClone)
        End If
        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemMoved, Nothing)
    End Sub

    ''' <summary>
    ''' Also reached through the Delete key. ItemDeleted is raised whenever the list is non-empty,
    ''' even if nothing was selected.
    ''' </summary>
    Private Sub OnMenuDelete(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuDelete.Click
        If Me.ListViewControl.Items Is Nothing Then Exit Sub
        If Me.ListViewControl.Items.Count <= 0 Then Exit Sub

        If Me.ListViewControl.SelectedItems.Count > 0 Then
            For Each MyItem As System.Windows.Forms.ListViewItem In Me.ListViewControl.SelectedItems
                Me.ListViewControl.Items.Remove(MyItem)
            Next
        End If

        ' Redraws the list after the removals.
        Me.ListViewControl.Refresh()

        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemDeleted, Nothing)
    End Sub

    Private Sub OnMenuMoveDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuMoveDown.Click
        MoveUpDown(False)
    End Sub

    Private Sub OnMenuMoveUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuMoveUp.Click
        MoveUpDown(True)
    End Sub

    ''' <summary>
    ''' Sends the stored Tag as MyData, so listeners can show properties for the item that was last
    ''' clicked.
    ''' </summary>
    Private Sub OnMenuProperties(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuProperties.Click
        If mvarSelectedItem Is Nothing Then Exit Sub
        RaiseEvent PropertyChanged(Me, PropertyEnum.Properties, mvarSelectedItem)
    End Sub

    ''' <summary>
    ''' Only the Delete key is handled. It runs the same removal as the Delete menu item.
    ''' </summary>
    Protected Overrides Sub OnListViewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Delete Then
            OnMenuDelete(Nothing, System.EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. First the drag permission and selection are reset, all menu items are
    ''' disabled, and ItemSelected is raised with Nothing so listeners can clear their state. Only
    ''' after that, if a tagged item was hit, are the menu items enabled to suit its position and
    ''' ItemSelected raised a second time with the Tag. For an Undefined type the handler exits
    ''' early and leaves the menu state as it was.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.mvarAllowDragDrop = False
        Me.mvarSelectedItem = Nothing
        If Me.DataType = DataTypeEnum.Undefined Then Exit Sub

        Me.menuDelete.Enabled = False
        Me.menuSelectAll.Enabled = False
        Me.menuMoveUp.Enabled = False
        Me.menuMoveDown.Enabled = False
        Me.menuProperties.Enabled = False

        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, Nothing)
        If Me.ListViewControl.Items Is Nothing Then Exit Sub
        If Me.ListViewControl.Items.Count <= 0 Then Exit Sub

        ' which items was clicked
        Dim ListItem As System.Windows.Forms.ListViewItem = Me.NodeHitTest(e.X, e.Y)
        If ListItem Is Nothing Then Exit Sub
        If ListItem.Tag Is Nothing Then Exit Sub

        ' setup items
        Dim MyItem As Object = ListItem.Tag

        ' refine the events for individual menu-items
        Me.menuDelete.Enabled = (Me.ListViewControl.Items.Count > 0)
        Me.menuSelectAll.Enabled = (Me.ListViewControl.Items.Count > 0)
        Me.menuMoveUp.Enabled = (ListItem.Index > 0)
        ' With 3 items, clicking the item at index 2 makes 2 < 2 false, so Move down stays
        ' disabled.
        Me.menuMoveDown.Enabled = (ListItem.Index < Me.ListViewControl.Items.Count - 1)
        RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, MyItem)

        mvarSelectedItem = MyItem
        Me.menuProperties.Enabled = Not mvarSelectedItem Is Nothing
    End Sub

    ''' <summary>
    ''' On right-button release the menu opens at the cursor, converted to screen coordinates. Which
    ''' menu items are enabled was set by the mouse-down just before.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If e.Button = MouseButtons.Right Then
            Dim Point As Point = New Point(e.X, e.Y)
            Me.PopupMenu.Show(Me.ListViewControl.PointToScreen(Point))
        End If

    End Sub

    ''' <summary>
    ''' Picks ShortTooltip by exact tag type. Any other type leaves the text empty, and an exception
    ''' during the lookup also gives empty text. The text is assigned only when it changes, so
    ''' moving within one item does not reset the tooltip on every event.
    ''' </summary>
    Protected Overrides Sub OnListViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        '/// carries out the main tooltip work 
        Dim MyToolTip As String = ""
        Dim MyItem As Object

        Dim MyListViewItem As System.Windows.Forms.ListViewItem = Me.NodeHitTest(e.X, e.Y)
        If MyListViewItem Is Nothing Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        If MyListViewItem.Tag Is Nothing Then
            mvarTooltip.ToolTipText = ""
            Exit Sub
        End If

        Try

            MyItem = MyListViewItem.Tag

            Select Case True
                Case MyItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                    MyToolTip = CType(MyItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).ShortTooltip
                Case MyItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                    MyToolTip = CType(MyItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).ShortTooltip
                Case MyItem.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                    MyToolTip = CType(MyItem, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).ShortTooltip
            End Select

        Catch ex As Exception
            MyToolTip = String.Empty
        End Try

        If MyToolTip <> mvarTooltip.ToolTipText Then mvarTooltip.ToolTipText = MyToolTip

    End Sub

    ''' <summary>
    ''' Rejects the drag when it is not allowed, when there are no formats, or when there is more
    ''' than one format. A single format name is accepted if it equals the full type name of Member
    ''' or Measure. DataType is not checked here: dropping a Measure on a Dimension list shows Copy,
    ''' but DropItemOnListView then adds nothing and raises nothing.
    ''' </summary>
    Protected Overrides Sub OnListViewDragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        If Not mvarAllowDragDrop Then
            e.Effect = DragDropEffects.None
            Exit Sub
        End If

        Dim i As Integer
        Dim MyFormatArray As String() = e.Data.GetFormats
        Dim MyFormats As String = ""
        Me.mvarFormatString = ""

        If MyFormatArray Is Nothing Then
            e.Effect = DragDropEffects.None
            Exit Sub
        End If

        If MyFormatArray.Length > 1 Then
            e.Effect = DragDropEffects.None
            Exit Sub
        End If

        For i = MyFormatArray.GetLowerBound(0) To MyFormatArray.GetUpperBound(0)
            ' basically there should only be one of there objects dropped onto the target 
            ' DataDataSource and Filter DataSource List
            MyFormats = MyFormats & MyFormatArray(i)
        Next i



        ' based on the type of object being sent by the control
        ' GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure or GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member
        ' accept the maching types (CLASS not TYPE)
        ' and also use the angle of the objects 
        ' only for the measure angle the Classes will be same 

        mvarFormatString = MyFormats
        ' The format name is compared directly with the type's FullName, so the drag source must
        ' register the object under that exact name.
        Select Case MyFormats
            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).FullName

                e.Effect = DragDropEffects.Copy

            Case GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).FullName
                e.Effect = DragDropEffects.Copy

            Case Else
                e.Effect = DragDropEffects.None

        End Select
    End Sub

    Protected Overrides Sub OnListViewDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

        ' Uses the format stored by the last DragOver. ItemAdded fires only if an item was
        ' actually added.
        Me.DropItemOnListView(e.Data.GetData(Me.mvarFormatString), True)

    End Sub

#End Region

#Region "Localisation"
    ''' <summary>
    ''' Any exception stops the remaining assignments and is swallowed, so captions already assigned
    ''' keep their new text and the rest keep their earlier text.
    ''' </summary>
    Public Sub ResetLocalization()
        Try

            Me.menuDelete.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_DELETE
            Me.menuSelectAll.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_SELECT_ALL
            Me.menuMoveUp.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MOVE_UP
            Me.menuMoveDown.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MOVE_DOWN
            Me.menuProperties.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_PROPERTIES

        Catch ex As Exception
        End Try
    End Sub


#End Region
End Class
