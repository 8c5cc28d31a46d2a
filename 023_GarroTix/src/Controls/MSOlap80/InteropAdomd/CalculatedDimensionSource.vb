' Presents an OLAP cube as a tree whose nodes carry model objects in their Tag, such as cubes,
' dimensions, hierarchies, levels, members, measures, measure groups, local calculated members and
' sets, named sets and inner queries. It drives a context menu from whichever node was last
' pressed. OnTreeViewMouseDown stores that node in mvarSelectedNode and enables menu items by the
' exact type of its Tag. The menu handlers then read that field to reload, trim, search, edit or
' delete nodes through helpers such as AddMeasures and SelectLevelMembers. Results reach the host
' only through PropertyChanged, including MDX text the Insert submenu puts on the clipboard.
' PreparePopupMenu must run before the mouse and localization handlers, because it creates the
' items they use.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Dialogs.MSOlap80.AdomdEditorDialogs
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Namespace Controls.MSOlap80.InteropAdomd
''' <summary>
''' Without a subscriber to PropertyChanged, selections, double clicks, property requests and Insert
''' commands change nothing outside the tree and the clipboard.
''' </summary>
Public Class CalculatedDimensionSource

    ''' <summary>
    ''' Kinds of notification carried by PropertyChanged. The members without an explicit value take
    ''' 0 to 5 in order, so AddSelectedItem is 0 and CopyDrillDownMemberDescendantLevel is 5.
    ''' </summary>
    Enum PropertyEnum
        AddSelectedItem
        ItemSelected
        Properties
        CopyLevelFunction
        CopySearchLevelMembers
        CopyDrillDownMemberDescendantLevel
        ' The names the member selection dialog reads: a double-clicked item is chosen,
        ' and the Properties menu shows the item's properties.
        DialogOk = AddSelectedItem
        ShowProperty = Properties
        ''' <summary>
        ''' DialogCancel is set to 6, one past the last sequential member, so unlike the two aliases
        ''' above it shares its value with no other name.
        ''' </summary>
        DialogCancel = 6
    End Enum
    ''' <summary>
    ''' MyData is declared ByRef, so a handler can assign it. What it holds depends on MyProperty: a
    ''' node's model object or Nothing for ItemSelected, the model object or clipboard text for
    ''' AddSelectedItem, the model object for Properties, and the clicked menu item for the three
    ''' Copy kinds.
    ''' </summary>
    Delegate Sub PropertyChangeHandler(ByVal MySender As CalculatedDimensionSource, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)
    Event PropertyChanged As PropertyChangeHandler
    ''' <summary>
    ''' The items are declared WithEvents so the Handles clauses below follow whichever instance the
    ''' field holds. PreparePopupMenu assigns new items each time it runs, and assigning a
    ''' WithEvents field moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents menuCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSearchMembers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClearCache As ToolStripMenuItem
    Friend WithEvents menuClearMember As ToolStripMenuItem
    Friend WithEvents menuFind As ToolStripMenuItem
    ''' <summary>
    ''' Backing field for AllowExtendedMenu. It is read when the menu is built and again whenever a
    ''' Level, Member, Dimension or Heirarchy node is pressed.
    ''' </summary>
    Protected mvarAllowExtendedMenu As Boolean
    ''' <summary>
    ''' Find window kept between calls to ShowFind. It is rebuilt when it is still Nothing or has
    ''' been disposed, and SelectLevelMembers hides it.
    ''' </summary>
    Public finder As FrmFindEditor

    ''' <summary>
    ''' Builds only the designer components; no cube is passed to the base constructor.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Forwards the cube and every display option unchanged to the base constructor, then builds
    ''' the components. The defaults 0 and 2 are converted to the base display mode and depth
    ''' enumerations.
    ''' </summary>
    Public Sub New(ByRef MyCube As Cube, Optional ByVal MyDisplayMode As DimensionSource.DisplayModeEnum = 0, Optional ByVal MyDisplayDepth As DimensionSource.DisplayDepthEnum = 2, Optional ByVal MyShowHeaders As Boolean = True, Optional ByVal MyShowMenu As Boolean = True, Optional ByVal MyShowTooltip As Boolean = True, Optional ByVal MyIncludeHierarchyCache As Boolean = False, Optional ByVal MyIncludeHierarchyMemberDefinitions As Boolean = False, Optional ByVal MyIncludeHierarchySetDefinitions As Boolean = False)
        MyBase.New(MyCube, MyDisplayMode, MyDisplayDepth, MyShowHeaders, MyShowMenu, MyShowTooltip, MyIncludeHierarchyCache, MyIncludeHierarchyMemberDefinitions, MyIncludeHierarchySetDefinitions)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Lets the base localize its own parts first, then sets the texts of this class's menu items
    ''' from the resource strings.
    ''' </summary>
    Public Overrides Sub ResetLocalization()
        MyBase.ResetLocalization()
        Try
            ' menuCopy is the only item checked for Nothing because it exists only when the
            ' extended menu was built. The other items are expected to exist already, and any
            ' exception silently ends the remaining assignments.
            If menuCopy IsNot Nothing Then menuCopy.Text = My.Resources.CubePlayerLocalization.Z00004_INSERT
            menuRefresh.Text = My.Resources.CubePlayerLocalization.ELEMENT_REFRESH
            menuSearchMembers.Text = My.Resources.CubePlayerLocalization.ELEMENT_FIND_MEMBERS
            menuProperties.Text = My.Resources.CubePlayerLocalization.ELEMENT_PROPERTIES
            menuDelete.Text = My.Resources.CubePlayerLocalization.Z00011_DELETE
            menuEdit.Text = My.Resources.CubePlayerLocalization.Z00011_EDIT
            menuClearCache.Text = My.Resources.CubePlayerLocalization.Z00014_CLEAR_CACHE
            menuClearMember.Text = My.Resources.CubePlayerLocalization.Z00014_CLEAR_MEMBER
            ' The Ctrl+F shortcut appears only as a prefix of the caption; no ShortcutKeys value
            ' is set on the item here.
            menuFind.Text = "Ctrl+F - " & My.Resources.CubePlayerLocalization.Z00014_FIND
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the popup from scratch. It empties PopupMenu, creates new item objects, adds them
    ''' in the order listed below with every per-node item disabled, and attaches icons last.
    ''' </summary>
    Public Overrides Sub PreparePopupMenu()
        Try
            ' Items Order
            '__________________________________________
            ' Copy
            ' -----------------
            ' SearchMembers
            ' -----------------
            ' Delete
            ' Edit
            ' -----------------
            ' ClearCache
            ' ClearMember
            ' -----------------
            ' Refresh
            ' -----------------
            ' Properties
            If PopupMenu IsNot Nothing Then
                ' Clearing first keeps repeated calls from stacking duplicate items and
                ' separators.
                If PopupMenu.Items.Count > 0 Then PopupMenu.Items.Clear()
            End If

            ' These English captions stay until ResetLocalization assigns the resource texts.
            menuRefresh = New ToolStripMenuItem("Refresh") ' 29
            menuSearchMembers = New ToolStripMenuItem("Find Members")
            menuProperties = New ToolStripMenuItem("Properties") ' 30

            menuDelete = New ToolStripMenuItem("Delete") ' 28
            menuEdit = New ToolStripMenuItem("Edit")

            menuClearCache = New ToolStripMenuItem("Clear|Cache")
            menuClearMember = New ToolStripMenuItem("Clear|Member") ' 28

            menuFind = New ToolStripMenuItem("Find|Cube")

            ' Every item starts disabled; OnTreeViewMouseDown enables only those that apply to the
            ' pressed node.
            menuRefresh.Enabled = False
            menuSearchMembers.Enabled = False
            menuProperties.Enabled = False

            menuDelete.Enabled = False
            menuEdit.Enabled = False

            menuClearCache.Enabled = False
            menuClearMember.Enabled = False
            menuFind.Enabled = False
            ' AllowExtendedMenu is checked once, at build time. Turning it on later adds no Insert
            ' item until this method runs again.
            If AllowExtendedMenu Then
                menuCopy = New ToolStripMenuItem("Insert")
                ' Image 24 is used only when the list holds more than 24 images, so a shorter list
                ' leaves Insert without an icon.
                If ImageList16 IsNot Nothing AndAlso ImageList16.Images.Count > 24 Then menuCopy.Image = ImageList16.Images(24)
                PopupMenu.Items.Add(menuCopy)
                PopupMenu.Items.Add(New ToolStripSeparator())

            End If

            PopupMenu.Items.Add(menuSearchMembers)
            PopupMenu.Items.Add(New ToolStripSeparator())

            PopupMenu.Items.Add(menuDelete)
            PopupMenu.Items.Add(menuEdit)

            PopupMenu.Items.Add(New ToolStripSeparator())

            PopupMenu.Items.Add(menuClearCache)
            PopupMenu.Items.Add(menuClearMember)

            PopupMenu.Items.Add(New ToolStripSeparator())

            PopupMenu.Items.Add(menuRefresh)
            PopupMenu.Items.Add(New ToolStripSeparator())
            PopupMenu.Items.Add(menuProperties)

            ' Find follows Properties with no separator. OnTreeViewMouseDown hides it when most
            ' tagged nodes are pressed and shows it again for Cube nodes.
            PopupMenu.Items.Add(menuFind)

            ' Icons are attached after every item is added, so returning early here still leaves a
            ' complete menu, only without images. Edit and Find receive no icon.
            If ImageList16 Is Nothing Then Exit Sub
            If ImageList16.Images.Count <= 0 Then Exit Sub

            menuSearchMembers.Image = ImageList16.Images(157)
            menuRefresh.Image = ImageList16.Images(29)
            menuProperties.Image = ImageList16.Images(30)
            menuDelete.Image = ImageList16.Images(28)

            menuClearCache.Image = ImageList16.Images(36)
            ' Clear Member reuses the image index given to Delete.
            menuClearMember.Image = ImageList16.Images(28)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Hands the selected node to a host form through reflection. The node's Text and Tag are
    ''' wrapped in a one-item ListView and passed, with an event type string, to the host's
    ''' DesignerClipboardDispatcher method.
    ''' </summary>
    Public Sub OnMenuCopyToClipboard_External(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim MyForm As Form = Me.FindForm()


        ' The host is taken as the eighth ancestor of this control, so this relies on a fixed
        ' nesting of containers. The ancestor is converted to Form implicitly.
        Dim MainForm As Form = Parent.Parent.Parent.Parent.Parent.Parent.Parent.Parent

        If MainForm Is Nothing Then Exit Sub

        ' GetMethod returns Nothing when the host has no public method of that name. The Invoke
        ' below then fails inside the Try and the call is dropped.
        Dim MyMethod As System.Reflection.MethodInfo = MainForm.GetType.GetMethod("DesignerClipboardDispatcher")

        Dim MyStrData As String = ""
        Dim EventType As String = ""
        Dim ObjectType As String = ""

        Dim itemValue As String = ""
        Dim MyListView As New ListView

        Try
            ' With no selected node, the ListView stays empty and EventType stays an empty string,
            ' yet the dispatcher is still invoked.
            If TreeViewControl.SelectedNode IsNot Nothing Then
                Dim MyItem As New ListViewItem
                MyItem.Tag = TreeViewControl.SelectedNode.Tag
                MyItem.Text = TreeViewControl.SelectedNode.Text
                MyItem.Name = TreeViewControl.SelectedNode.Text
                MyListView.Items.Add(MyItem)
                EventType = "COPY"
            End If

            ' The argument array must match the dispatcher's parameters in order: sender, an empty
            ' EventArgs, the ListView, and the event type.
            MyMethod.Invoke(MainForm, New Object() {sender, EventArgs.Empty, MyListView, EventType})

            Dim cnt As Integer = 0

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Sets the menu state that OnTreeViewMouseUp later shows. It clears the old highlight,
    ''' disables the per-node items, and hit-tests the press point. It then enables items by the
    ''' exact runtime type of the node's Tag and reports the selection through ItemSelected.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' The previous node gets the tree's own colours back before the reference is dropped, so
        ' only one node stays highlighted.
        If mvarSelectedNode IsNot Nothing Then
            mvarSelectedNode.BackColor = TreeViewControl.BackColor
            mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
            mvarSelectedNode = Nothing
        End If

        ' menuClearCache is not reset here because each path that reaches a tagged node sets it
        ' explicitly.
        menuRefresh.Enabled = False
        menuSearchMembers.Enabled = False
        menuProperties.Enabled = False
        menuDelete.Enabled = False
        menuEdit.Enabled = False
        menuClearMember.Enabled = False
        menuFind.Enabled = False

        If menuCopy IsNot Nothing Then menuCopy.Enabled = False

        Dim MyNode As TreeNode = NodeHitTest(e.X, e.Y)
        ' Pressing empty space or an untagged node leaves no selection and sends ItemSelected with
        ' Nothing.
        If MyNode Is Nothing Then

            PaintSelectedNode()

            RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, Nothing)

        Else

            If MyNode.Tag Is Nothing Then

                PaintSelectedNode()

                RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, Nothing)

            Else

                Dim MyTagData As Object = MyNode.Tag

                ' Both the tree's selection and mvarSelectedNode now point at the node. Most menu
                ' handlers read mvarSelectedNode, while OnMenuEdit and OnMenuDelete read
                ' TreeViewControl.SelectedNode.
                TreeViewControl.SelectedNode = MyNode

                mvarSelectedNode = MyNode

                PaintSelectedNode()

                ' si può fare solo l'add e properties se ci sono membri
                If MyTagData.GetType Is GetType(Heirarchy) AndAlso MyNode.Name.StartsWith("Cached|Members") Then
                    menuRefresh.Enabled = True
                    menuSearchMembers.Enabled = True
                    menuProperties.Enabled = False

                    ' GetNodeCount(False) counts direct children only, so Clear Cache is offered
                    ' only when at least one node is loaded directly under this one.
                    If mvarSelectedNode.GetNodeCount(False) > 0 Then
                        menuClearCache.Enabled = True
                    Else
                        menuClearCache.Enabled = False
                    End If

                Else

                    menuClearCache.Enabled = False

                    ' Every other tagged node is reported to the host. Properties is then enabled
                    ' by default, and the cases below may switch it off again.
                    RaiseEvent PropertyChanged(Me, PropertyEnum.ItemSelected, MyTagData)

                    menuProperties.Enabled = True

                    ' The popup is re-enabled here because Case Else below disables it for tag
                    ' types that are not listed.
                    PopupMenu.Enabled = True

                    menuFind.Enabled = False
                    menuFind.Visible = False

                    ' With Index fixed at True, each Case becomes a type test, and the first true
                    ' test wins. GetType Is compares exact types, so a subclass of a listed type
                    ' falls through to Case Else.
                    Dim Index As Boolean = True
                    Select Case True
                        ' Only cubes offer Find; Properties is switched back off for them.
                        Case Index = (MyTagData.GetType Is GetType(Cube))

                            menuRefresh.Enabled = True
                            If menuProperties IsNot Nothing Then menuProperties.Enabled = False

                            menuFind.Enabled = True
                            menuFind.Visible = True

                        ' Measure levels get only Refresh. Other levels also get Find Members and,
                        ' in extended mode, an Insert dropdown rebuilt for that level.
                        Case Index = (MyTagData.GetType Is GetType(Level))

                            menuRefresh.Enabled = True

                            If CType(MyTagData, Level).IsMeasureLevel = False Then
                                menuSearchMembers.Enabled = True
                                If AllowExtendedMenu = True AndAlso menuCopy IsNot Nothing Then
                                    menuCopy.Tag = MyTagData
                                    PrepareExtendedLevelMenuExternal(CType(MyTagData, Level), menuCopy)
                                    If menuCopy IsNot Nothing Then menuCopy.Enabled = True
                                End If

                            End If

                        ' MemberChildrenCardinality decides whether Refresh and Find Members
                        ' apply. A leaf member keeps only Insert, Properties and Clear Member.
                        Case Index = (MyTagData.GetType Is GetType(Member))

                            If AllowExtendedMenu = True AndAlso menuCopy IsNot Nothing Then
                                menuCopy.Tag = MyTagData
                                PrepareExtendedMemberMenuExternal(CType(MyTagData, Member), menuCopy)
                                If menuCopy IsNot Nothing Then menuCopy.Enabled = True
                            End If

                            If CType(MyTagData, Member).MemberChildrenCardinality > 0 Then
                                menuRefresh.Enabled = True
                                menuSearchMembers.Enabled = True
                            End If

                            ' posso sempre fare clear member

                            menuClearMember.Enabled = True
                            menuClearMember.Visible = True

                        ' Container nodes for calculated members, calculated sets, named set
                        ' groups and inner query groups can only be reloaded.
                        Case Index = (MyTagData.GetType Is GetType(LocalCalculatedMembers))

                            menuRefresh.Enabled = True
                            If menuProperties IsNot Nothing Then menuProperties.Enabled = False


                        Case Index = (MyTagData.GetType Is GetType(LocalCalculatedSets))

                            menuRefresh.Enabled = True
                            If menuProperties IsNot Nothing Then menuProperties.Enabled = False

                        Case Index = (MyTagData.GetType Is GetType(NamedSetGroups))

                            menuRefresh.Enabled = True
                            If menuProperties IsNot Nothing Then menuProperties.Enabled = False

                        Case Index = (MyTagData.GetType Is GetType(NamedSetGroup))

                            menuRefresh.Enabled = True
                            If menuProperties IsNot Nothing Then menuProperties.Enabled = False

                        ' From here on the tests read mvarSelectedNode.Tag, which is the same
                        ' object as MyTagData because mvarSelectedNode was set to MyNode above.
                        Case Index = (mvarSelectedNode.Tag.GetType Is GetType(CPInnerQueryGroups))

                            menuRefresh.Enabled = True
                            If menuProperties IsNot Nothing Then menuProperties.Enabled = False

                        Case Index = (mvarSelectedNode.Tag.GetType Is GetType(CPInnerQueryGroup))

                            menuRefresh.Enabled = True
                            If menuProperties IsNot Nothing Then menuProperties.Enabled = False

                        ' Only the default measure group can be refreshed, matching OnMenuRefresh,
                        ' which reloads measures only for that group type.
                        Case Index = (mvarSelectedNode.Tag.GetType Is GetType(CPMeasureGroup))
                            Dim MyMeasureGroup As CPMeasureGroup = mvarSelectedNode.Tag
                            If MyMeasureGroup.MeasureGroupType = MeasureGroupEnum.DefaultGroup Then menuRefresh.Enabled = True
                            If menuProperties IsNot Nothing Then menuProperties.Enabled = False


                        ' Refresh is offered for every dimension, although OnMenuRefresh acts only
                        ' on measure dimensions.
                        Case Index = (mvarSelectedNode.Tag.GetType Is GetType(Dimension))

                            menuRefresh.Enabled = True
                            menuSearchMembers.Enabled = False
                            menuProperties.Enabled = True
                            If AllowExtendedMenu = True AndAlso menuCopy IsNot Nothing Then
                                menuCopy.Enabled = False
                            End If

                        ' A plain hierarchy gets Insert enabled, but its dropdown is cleared and
                        ' nothing is added to it.
                        Case Index = (mvarSelectedNode.Tag.GetType Is GetType(Heirarchy))

                            menuRefresh.Enabled = True
                            menuSearchMembers.Enabled = True
                            menuProperties.Enabled = True

                            If AllowExtendedMenu = True AndAlso menuCopy IsNot Nothing Then
                                menuCopy.Tag = MyTagData
                                menuCopy.DropDownItems.Clear()
                                menuCopy.Enabled = True
                            End If


                        ' Local calculated members and sets can be edited and deleted; Insert is
                        ' off for them even in extended mode.
                        Case Index = (MyTagData.GetType Is GetType(LocalCalculatedMember))

                            menuDelete.Enabled = True
                            menuEdit.Enabled = True
                            If menuCopy IsNot Nothing Then menuCopy.Enabled = False

                        Case Index = (MyTagData.GetType Is GetType(LocalCalculatedSet))

                            menuDelete.Enabled = True
                            menuEdit.Enabled = True
                            If menuCopy IsNot Nothing Then menuCopy.Enabled = False

                        Case Index = (MyTagData.GetType Is GetType(NamedSet))

                            menuDelete.Enabled = True
                            menuEdit.Enabled = True

                        Case Index = (MyTagData.GetType Is GetType(CPInnerQuery))

                            menuDelete.Enabled = True
                            menuEdit.Enabled = True

                        ' Only user-defined measures get Delete and Edit.
                        Case Index = (MyTagData.GetType Is GetType(Measure))
                            Try
                                Dim MyMeasure As Measure = MyTagData
                                If MyMeasure.MeasureScope = MeasureScopeEnum.UserDefined Then

                                    menuDelete.Enabled = True

                                    menuEdit.Enabled = True
                                End If

                                ' Catch OLAP SERVER 2000 Error
                            Catch ex As Exception
                            End Try


                        ' Tag types not listed above disable the whole popup.
                        Case Else

                            PopupMenu.Enabled = False

                    End Select

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows the popup on a right-button release over a tagged node, and only when the popup has
    ''' items. The item states were already set by OnTreeViewMouseDown for the same press.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim MyNode As TreeNode = NodeHitTest(e.X, e.Y)
        If MyNode Is Nothing Then Exit Sub
        If MyNode.Tag Is Nothing Then Exit Sub
        If PopupMenu.Items.Count <= 0 Then Exit Sub
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The point is in tree client coordinates, so it is converted to screen coordinates
            ' for Show.
            Dim MyPoint As New Point(e.X, e.Y)
            PopupMenu.Show(TreeViewControl.PointToScreen(MyPoint))
        End If
    End Sub

    ''' <summary>
    ''' Starts a copy drag for a node whose Tag is one of the listed model types.
    ''' </summary>
    Protected Overrides Sub OnTreeViewItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)

        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        ' A VisibilitySupportedNode item may be dragged only when it carries a CPMeasureGroup. Any
        ' other item goes on to the type filter below.
        If e.Item.GetType IsNot GetType(TreeNode) Then
            If e.Item IsNot Nothing AndAlso e.Item.GetType Is GetType(VisibilitySupportedNode) Then
                If CType(e.Item, VisibilitySupportedNode).Tag Is Nothing OrElse Not CType(e.Item, VisibilitySupportedNode).Tag.GetType Is GetType(CPMeasureGroup) Then Exit Sub
            End If
        End If
        Dim MyNode As TreeNode = CType(e.Item, TreeNode)
        Dim MyItem As Object = MyNode.Tag
        If MyItem Is Nothing Then Exit Sub
        Dim MyDataType As Type = MyItem.GetType
        Dim canDrag As Boolean = True

        ' As in OnTreeViewMouseDown, the first matching type wins. The empty Case bodies mark the
        ' allowed types, and Case Else cancels the drag.
        Select Case canDrag
            Case (MyDataType Is GetType(Dimension))

            Case (MyDataType Is GetType(Heirarchy))

            Case (MyDataType Is GetType(Level))

            Case (MyDataType Is GetType(Member))

            Case (MyDataType Is GetType(Measure))

            Case (MyDataType Is GetType(LocalCalculatedMember))

            Case (MyDataType Is GetType(LocalCalculatedSet))


            Case (MyDataType Is GetType(NamedSet))


            Case (MyDataType Is GetType(CPInnerQuery))

            Case (MyDataType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryFunction.QueryFunction))

            Case (MyDataType Is GetType(CPMeasureGroup))
            Case Else
                Exit Sub
        End Select

        Dim cboDataObject As New DataObject()
        Dim cboDragDropEffects As DragDropEffects = DragDropEffects.Copy

        ' The data is keyed by the exact runtime type of the Tag. For example, a Level tag is
        ' stored under GetType(Level), so a drop target finds it only with that same type.
        cboDataObject.SetData(MyDataType, MyItem)
        TreeViewControl.DoDragDrop(cboDataObject, cboDragDropEffects)
    End Sub

    ''' <summary>
    ''' Double-clicking sends the Tag of the selected node as AddSelectedItem. The node comes from
    ''' the preceding mouse-down, not from a hit test at the double-click point.
    ''' </summary>
    Protected Overrides Sub OnTreeViewControlMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub

        If mvarSelectedNode.Nodes.Count = 1 AndAlso mvarSelectedNode.Nodes(0).Text <> "_Dummy_node_" Then
        End If

        RaiseEvent PropertyChanged(Me, PropertyEnum.AddSelectedItem, mvarSelectedNode.Tag)


    End Sub

    ''' <summary>
    ''' Selects t from code, scrolls it into view and repaints the highlight. When t is Nothing,
    ''' only the current node's colours are reset and mvarSelectedNode is kept.
    ''' </summary>
    Public Sub SelectNode(ByVal t As TreeNode)
        If SelectedNode IsNot Nothing Then
            ' The colours are reset to fixed white and black here, unlike OnTreeViewMouseDown,
            ' which restores the tree's own colours.
            TreeViewControl.SelectedNode.BackColor = Color.White
            TreeViewControl.SelectedNode.ForeColor = Color.Black
        End If

        If t IsNot Nothing Then
            ' Clearing the selection first makes the next assignment a change from no selection,
            ' even when t was already selected.
            TreeViewControl.SelectedNode = Nothing
            TreeViewControl.SelectedNode = t
            mvarSelectedNode = t
            t.EnsureVisible()

        End If

        PaintSelectedNode()

    End Sub

    ''' <summary>
    ''' Opens or reactivates a single find window, creating it when none exists or when the previous
    ''' one was disposed. Every exception, including a failed cast of the container, is swallowed.
    ''' </summary>
    Public Sub ShowFind()
        Try
            ' The third ancestor must be a SuperTabControl, because the find editor is built with
            ' it.
            Dim dc As SuperTabControl = CType(Parent.Parent.Parent, SuperTabControl)
            Dim NewFind As Boolean = False
            Dim ReOpenFind As Boolean = False
            If finder Is Nothing Then
                finder = New FrmFindEditor(dc)
                NewFind = True
            End If
            If finder.IsDisposed Then
                finder = New FrmFindEditor(dc)
                ReOpenFind = True
            End If
            ' Topmost, taskbar and position settings are applied only to a newly built window, so
            ' a window the user moved keeps its place.
            If NewFind = True Or ReOpenFind = True Then
                finder.TopMost = True
                finder.ShowInTaskbar = False
                ' For example, with the tree at Left 0, Width 200 and Top 0, the window opens at
                ' (205, 5) in this control's coordinates, converted to screen coordinates.
                finder.Location = PointToScreen(New Point(TreeViewControl.Left + TreeViewControl.Width + 5, TreeViewControl.Top + 5))
            End If
            If finder.Visible = False Then
                ' The window is shown modeless, with the containing form as its owner.
                finder.Show(FindForm())
            End If
            If finder.Focused = False Then
                finder.Select()
                finder.WindowState = FormWindowState.Normal
            End If
            ' Clear runs after Show and only for a new window, so an existing window keeps its
            ' previous contents.
            If NewFind = True Or ReOpenFind = True Then
                finder.Clear()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' OnTreeViewMouseDown enables this item only for Cube nodes. The sender test only confirms
    ''' that the click came from a menu item.
    ''' </summary>
    Private Sub OnMenuFind(ByVal sender As Object, ByVal e As EventArgs) Handles menuFind.Click
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub

        If sender IsNot Nothing AndAlso TypeOf sender Is ToolStripMenuItem Then
            Dim MyMenu As ToolStripMenuItem = sender
            If MyMenu IsNot Nothing Then
                ShowFind()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reloads the selected node according to the type of its Tag; types without a case are
    ''' ignored.
    ''' </summary>
    Private Sub OnMenuRefresh(ByVal sender As Object, ByVal e As EventArgs) Handles menuRefresh.Click
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub

        Dim MyLevel As Level
        Dim MyMember As Member
        Dim MyMeasureGroup As CPMeasureGroup

        Dim MyTagData As Boolean = True
        Select Case True
            Case MyTagData = (mvarSelectedNode.Tag.GetType Is GetType(Level))

                MyLevel = mvarSelectedNode.Tag
                If MyLevel.IsMeasureLevel Then Exit Sub

                ' Loaded children are replaced by a single "_Dummy_node_" child and the node is
                ' collapsed. This is the same marker the member searches below give to members
                ' whose children are not yet listed.
                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If

                Dim MyDummyNode As New TreeNode("_Dummy_node_")
                mvarSelectedNode.Nodes.Add(MyDummyNode)
                mvarSelectedNode.Collapse()

            Case MyTagData = (mvarSelectedNode.Tag.GetType Is GetType(Member))

                MyMember = mvarSelectedNode.Tag
                ' A member without children has nothing to reload.
                If MyMember.MemberChildrenCardinality <= 0 Then Exit Sub

                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If

                Dim MyDummyNode As New TreeNode("_Dummy_node_")
                mvarSelectedNode.Nodes.Add(MyDummyNode)
                mvarSelectedNode.Collapse()

            ' Container nodes are emptied and refilled at once by the matching Add method, rather
            ' than receiving a marker node.
            Case MyTagData = (mvarSelectedNode.Tag.GetType Is GetType(LocalCalculatedMembers))

                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If

                AddLocalCalculatedMembers(mvarSelectedNode)


            Case MyTagData = (mvarSelectedNode.Tag.GetType Is GetType(LocalCalculatedSets))

                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If

                AddLocalCalculatedSets(mvarSelectedNode)

            Case MyTagData = (mvarSelectedNode.Tag.GetType Is GetType(NamedSetGroups))

                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If

                AddNamedSetGroups(mvarSelectedNode)

            Case MyTagData = (mvarSelectedNode.Tag.GetType Is GetType(NamedSetGroup))

                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If

                AddNamedSets(mvarSelectedNode)


            Case MyTagData = (mvarSelectedNode.Tag.GetType Is GetType(CPInnerQueryGroups))

                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If

                AddInnerQueryGroups(mvarSelectedNode)

            Case MyTagData = (mvarSelectedNode.Tag.GetType Is GetType(CPInnerQueryGroup))

                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                End If

                AddInnerQueries(mvarSelectedNode)

            Case MyTagData = (mvarSelectedNode.Tag.GetType Is GetType(CPMeasureGroup))

                MyMeasureGroup = mvarSelectedNode.Tag
                ' Non-default measure groups are left as they are.
                If MyMeasureGroup.MeasureGroupType = MeasureGroupEnum.DefaultGroup Then
                    If mvarSelectedNode.Nodes.Count > 0 Then
                        mvarSelectedNode.Nodes.Clear()
                    End If

                    AddMeasures(mvarSelectedNode)
                End If

            Case MyTagData = (mvarSelectedNode.Tag.GetType Is GetType(Dimension))

                Dim MyDimension As Dimension = mvarSelectedNode.Tag
                ' For a measure dimension, the node is detached from its parent and the parent's
                ' dimensions are added again; mvarSelectedNode still refers to the detached node
                ' afterwards. Other dimensions are ignored.
                If MyDimension.IsMeasureDimension = True Then

                    Dim MyParent As TreeNode = mvarSelectedNode.Parent
                    MyParent.Nodes.Remove(mvarSelectedNode)

                    If mvarSelectedNode.Nodes.Count > 0 Then
                        mvarSelectedNode.Nodes.Clear()
                    End If

                    AddDimensions(MyParent)
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Trims a member node. A member with no children, or one whose children are loaded, is removed
    ''' from the tree along with its subtree. A member with children that are not yet loaded gets a
    ''' marker child and is collapsed.
    ''' </summary>
    Private Sub OnMenuClearMember(ByVal sender As Object, ByVal e As EventArgs) Handles menuClearMember.Click

        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub

        Dim MyMember As Member
        Dim MyDimension As Dimension

        Dim MyTagData As Boolean = True

        Select Case True
            Case MyTagData = (mvarSelectedNode.Tag.GetType Is GetType(Member))

                MyMember = mvarSelectedNode.Tag
                ' For example, a leaf with cardinality 0 is removed outright, and so is a member
                ' with cardinality 3 that has 3 loaded child nodes. Only a member with cardinality
                ' 3 and no child nodes reaches the marker below.
                If MyMember.MemberChildrenCardinality <= 0 Then
                    mvarSelectedNode.Nodes.Clear()
                    Try
                        mvarSelectedNode.Remove()
                    Catch ex As Exception
                    End Try
                    Exit Sub
                End If

                If mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                    Try
                        mvarSelectedNode.Remove()
                    Catch ex As Exception
                    End Try
                    Exit Sub
                End If

                Dim MyDummyNode As New TreeNode("_Dummy_node_")
                mvarSelectedNode.Nodes.Add(MyDummyNode)
                mvarSelectedNode.Collapse()

            ' For a measure dimension, the children are rebuilt by server type: hierarchies for
            ' the 2000 server, measure groups for 2005. Any other server type, or an empty
            ' Heirarchies collection, leaves the node empty.
            Case MyTagData = (mvarSelectedNode.Tag.GetType Is GetType(Dimension))

                MyDimension = mvarSelectedNode.Tag
                If MyDimension.IsMeasureDimension = True Then
                    If mvarSelectedNode.GetNodeCount(False) > 0 Then mvarSelectedNode.Nodes.Clear()
                    Select Case MyDimension.ServerType
                        Case OlapServerType.MSOLAPServer_2000
                            If MyDimension.Heirarchies.Count > 0 Then
                                AddHierarchies(mvarSelectedNode)
                            End If

                        Case OlapServerType.MSOLAPServer_2005
                            If MyDimension.Heirarchies.Count > 0 Then
                                AddMeasureGroups(mvarSelectedNode)
                            End If

                    End Select
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Reloads the cached members under a hierarchy node. The dimension case rebuilds a measure
    ''' dimension exactly as OnMenuClearMember does.
    ''' </summary>
    Private Sub OnMenuClearCache(ByVal sender As Object, ByVal e As EventArgs) Handles menuClearCache.Click

        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub
        Dim MyTagData As Boolean = True

        Select Case True

            Case MyTagData = (mvarSelectedNode.Tag.GetType Is GetType(Heirarchy))
                If mvarSelectedNode.GetNodeCount(False) > 0 Then mvarSelectedNode.Nodes.Clear()
                AddCachedMembers(mvarSelectedNode)

            Case MyTagData = (mvarSelectedNode.Tag.GetType Is GetType(Dimension))
                Dim MyDimension As Dimension = mvarSelectedNode.Tag
                If MyDimension.IsMeasureDimension = True Then

                    If mvarSelectedNode.GetNodeCount(False) > 0 Then mvarSelectedNode.Nodes.Clear()
                    Select Case MyDimension.ServerType
                        Case OlapServerType.MSOLAPServer_2000
                            If MyDimension.Heirarchies.Count > 0 Then
                                AddHierarchies(mvarSelectedNode)
                            End If

                        Case OlapServerType.MSOLAPServer_2005
                            If MyDimension.Heirarchies.Count > 0 Then
                                AddMeasureGroups(mvarSelectedNode)
                            End If

                    End Select
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Hides the find window, which is created TopMost, before delegating to the base selection,
    ''' whose result is returned unchanged.
    ''' </summary>
    Public Overrides Function SelectLevelMembers(ByRef StartLevel As Level, Optional ByVal IsSearch As String = "") As Members
        Try
            If Not Me Is Nothing Then
                If Not finder Is Nothing Then
                    finder.Hide()
                End If
            End If
        Catch ex As Exception
        End Try
        Return MyBase.SelectLevelMembers(StartLevel, IsSearch)

    End Function

    ''' <summary>
    ''' Lets the user choose members and puts them into the tree. Level and member nodes have their
    ''' children replaced by the choice, while hierarchy nodes get the chosen members added after
    ''' their existing children.
    ''' </summary>
    Private Sub OnMenuSearchMembers(ByVal sender As Object, ByVal e As EventArgs) Handles menuSearchMembers.Click

        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub

        Dim TreeNodeType As Boolean = True

        Select Case True
            Case TreeNodeType = (mvarSelectedNode.Tag.GetType Is GetType(Level))

                Dim MyMembers As Members = Nothing
                Dim MyLevel As Level = mvarSelectedNode.Tag
                If MyLevel.IsMeasureLevel Then Exit Sub

                MyMembers = SelectLevelMembers(MyLevel, "Editor")   ' si utilizza la selezione membri di livello
                ' se è escape
                If MyMembers Is Nothing Then Exit Sub
                ' An empty choice leaves the existing children in place, because Clear runs only
                ' after both checks.
                If MyMembers.Count <= 0 Then Exit Sub
                ' BeginUpdate and EndUpdate wrap the batch so the tree repaints once. The early
                ' exits above return before BeginUpdate, which keeps the pair matched.
                TreeViewControl.BeginUpdate()
                mvarSelectedNode.Nodes.Clear()
                For Each MyMember As Member In MyMembers
                    Dim MyMemb As TreeNode
                    ' Image 33 is used when MemberExpression is empty and 34 otherwise. A member
                    ' with children also gets a "_Dummy_node_" child marking children that are not
                    ' yet loaded.
                    If MyMember.MemberExpression = "" Then
                        MyMemb = New TreeNode(MyMember.MemberCaption, 33, 33)
                    Else
                        MyMemb = New TreeNode(MyMember.MemberCaption, 34, 34)
                    End If
                    MyMemb.Tag = MyMember
                    mvarSelectedNode.Nodes.Add(MyMemb)

                    If MyMember.MemberChildrenCardinality > 0 Then
                        Dim MyDummyNode As New TreeNode("_Dummy_node_")
                        MyMemb.Nodes.Add(MyDummyNode)
                    End If

                Next

                ' The node is expanded unless its only child carries the marker text.
                If mvarSelectedNode.GetNodeCount(False) = 1 AndAlso mvarSelectedNode.Nodes(0).Text = "_Dummy_node_" Then
                    mvarSelectedNode.Collapse()
                Else
                    mvarSelectedNode.Expand()
                End If

                TreeViewControl.EndUpdate()

            Case TreeNodeType = (mvarSelectedNode.Tag.GetType Is GetType(Member))
                Dim MyMember As Member = mvarSelectedNode.Tag

                ' A chosen child flagged MemberIsPlaceholder gets no node of its own;
                ' AddCascadeMembers receives it together with the parent node instead.
                Dim MyChildSet As Members = SelectChildMembers(MyMember)
                If MyChildSet Is Nothing Then Exit Sub
                If MyChildSet.Count <= 0 Then Exit Sub
                TreeViewControl.BeginUpdate()
                mvarSelectedNode.Nodes.Clear()

                For Each ChildMember As Member In MyChildSet

                    If ChildMember.MemberIsPlaceholder Then
                        AddCascadeMembers(ChildMember, mvarSelectedNode)
                        Continue For
                    End If

                    Dim MyChildNode As TreeNode
                    If ChildMember.MemberExpression = "" Then
                        MyChildNode = New TreeNode(ChildMember.MemberCaption, 33, 33)
                    Else
                        MyChildNode = New TreeNode(ChildMember.MemberCaption, 34, 34)
                    End If
                    MyChildNode.Tag = ChildMember
                    mvarSelectedNode.Nodes.Add(MyChildNode)

                    If ChildMember.MemberChildrenCardinality > 0 Then
                        Dim MyDummyNode As New TreeNode("_Dummy_node_")
                        MyChildNode.Nodes.Add(MyDummyNode)
                    End If
                Next
                If mvarSelectedNode.GetNodeCount(False) = 1 AndAlso mvarSelectedNode.Nodes(0).Text = "_Dummy_node_" Then
                    mvarSelectedNode.Collapse()
                Else
                    mvarSelectedNode.Expand()
                End If

                TreeViewControl.EndUpdate()

            Case TreeNodeType = (mvarSelectedNode.Tag.GetType Is GetType(Heirarchy))

                Dim MyMembersSet As Members = Nothing
                Dim MyHierarchy As Heirarchy = mvarSelectedNode.Tag
                ' Measure hierarchies are skipped.
                If MyHierarchy.IsMeasureHierarchy Then Exit Sub

                MyMembersSet = SelectHeirarchyMembers(MyHierarchy, "Search")

                If MyMembersSet Is Nothing Then Exit Sub
                If MyMembersSet.Count <= 0 Then Exit Sub
                ' Unlike the level and member cases, the existing children are kept here. This is
                ' why a leftover marker node may have to be removed afterwards.
                TreeViewControl.BeginUpdate()

                For Each MyMember As Member In MyMembersSet

                    Dim MyChildNode As TreeNode

                    If MyMember.MemberExpression = "" Then
                        MyChildNode = New TreeNode(MyMember.MemberCaption, 33, 33)
                    Else
                        MyChildNode = New TreeNode(MyMember.MemberCaption, 34, 34)
                    End If

                    MyChildNode.Tag = MyMember
                    mvarSelectedNode.Nodes.Add(MyChildNode)

                    If MyMember.MemberChildrenCardinality > 0 Then
                        Dim MyDummyNode As New TreeNode("_Dummy_node_")
                        MyChildNode.Nodes.Add(MyDummyNode)
                    End If

                Next

                If mvarSelectedNode.GetNodeCount(False) = 1 AndAlso mvarSelectedNode.Nodes(0).Text = "_Dummy_node_" Then
                    mvarSelectedNode.Collapse()
                Else
                    mvarSelectedNode.Expand()
                    Try
                        ' rimuove eventuale dummy node dovuto a lettura membri sbilanciata.
                        If mvarSelectedNode.Nodes.Count > 1 Then
                            ' Only the first marker node is removed. The loop exits right after
                            ' the removal, so the collection is not enumerated further once it has
                            ' changed.
                            For Each child As TreeNode In mvarSelectedNode.Nodes
                                If child.Text = "_Dummy_node_" Then
                                    mvarSelectedNode.Nodes.Remove(child)
                                    Exit For
                                End If
                            Next
                        End If
                    Catch ex As Exception
                    End Try
                End If


                TreeViewControl.EndUpdate()
        End Select


    End Sub

    ''' <summary>
    ''' OnTreeViewMouseDown enables this item for most tagged nodes, but not for cubes, container
    ''' nodes, measure groups or the cached-members hierarchy.
    ''' </summary>
    Private Sub OnMenuProperties(ByVal sender As Object, ByVal e As EventArgs) Handles menuProperties.Click
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub

        RaiseEvent PropertyChanged(Me, PropertyEnum.Properties, mvarSelectedNode.Tag)

    End Sub

    ''' <summary>
    ''' Edits the selected object through the matching editor. When the editor reports success, the
    ''' node caption is refreshed from the object's Name. This handler reads
    ''' TreeViewControl.SelectedNode rather than mvarSelectedNode.
    ''' </summary>
    Private Sub OnMenuEdit(ByVal sender As Object, ByVal e As EventArgs) Handles menuEdit.Click

        If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub
        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
        Dim MyTagData As Boolean = True

        Select Case True
            Case MyTagData = (Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(Measure))
                Dim NewItem As Boolean = False
                Dim MyMeasure As Measure = Me.TreeViewControl.SelectedNode.Tag
                Dim MyMeasureGroup As CPMeasureGroup = MyMeasure.MeasureGroup

                If MyMeasure Is Nothing Then Exit Sub
                If MyMeasureGroup Is Nothing Then Exit Sub
                ' A True result means the edit was accepted; the Tag is then set to MyMeasure
                ' again, together with the new caption.
                NewItem = EditCalculatedMeasure(MyMeasure)
                If NewItem Then
                    Me.TreeViewControl.SelectedNode.Text = MyMeasure.Name
                    Me.TreeViewControl.SelectedNode.Tag = MyMeasure
                End If


            Case MyTagData = (Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(LocalCalculatedMember))
                Dim NewItem As Boolean = False
                Dim MyLCMember As LocalCalculatedMember = Me.TreeViewControl.SelectedNode.Tag
                If MyLCMember Is Nothing Then Exit Sub
                NewItem = EditLocalCalculatedMember(MyLCMember)
                If NewItem Then
                    Me.TreeViewControl.SelectedNode.Text = MyLCMember.Name
                    Me.TreeViewControl.SelectedNode.Tag = MyLCMember
                End If

            Case MyTagData = (Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(LocalCalculatedSet))
                Dim NewItem As Boolean = False
                Dim MySetMember As LocalCalculatedSet = Me.TreeViewControl.SelectedNode.Tag
                If MySetMember Is Nothing Then Exit Sub

                NewItem = EditLocalCalculatedSet(MySetMember)
                If NewItem Then
                    Me.TreeViewControl.SelectedNode.Text = MySetMember.Name
                    Me.TreeViewControl.SelectedNode.Tag = MySetMember
                End If

            Case MyTagData = (Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(NamedSet))
                Dim NewItem As Boolean = False
                Dim MySetMember As NamedSet = Me.TreeViewControl.SelectedNode.Tag
                If MySetMember Is Nothing Then Exit Sub
                NewItem = EditCalculatedNamedSet(MySetMember)
                If NewItem Then
                    Me.TreeViewControl.SelectedNode.Text = MySetMember.Name
                    Me.TreeViewControl.SelectedNode.Tag = MySetMember
                End If

            Case MyTagData = (Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(CPInnerQuery))
                Dim NewItem As Boolean = False
                Dim MyCPInnerQuery As CPInnerQuery = Me.TreeViewControl.SelectedNode.Tag
                Dim MyDialog As DialogInnerQueryEditor
                If MyCPInnerQuery Is Nothing Then Exit Sub
                NewItem = False
                ' The inner query editor is built here and given both image lists before
                ' InitialiseControlState and ShowDialog are called.
                MyDialog = New DialogInnerQueryEditor(MyCPInnerQuery)
                MyDialog.ImageList16 = ImageList16
                MyDialog.ImageList16Olap = ImageList16Olap
                MyDialog.InitialiseControlState()
                MyDialog.ShowDialog()
                If MyDialog IsNot Nothing AndAlso MyDialog.DialogOk Then NewItem = MyDialog.DialogOk
                ' A form shown with ShowDialog is not disposed when it closes, so it is closed and
                ' disposed explicitly.
                MyDialog.Close()
                MyDialog.Dispose()
                MyDialog = Nothing
                If NewItem Then

                End If

            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Deletes the selected object after a Yes/No confirmation. Which tag types are handled depends
    ''' on mvarDisplayMode. The tree node is removed only when the model's remove method returns
    ''' True, so the tree follows the model.
    ''' </summary>
    Private Sub OnMenuDelete(ByVal sender As Object, ByVal e As EventArgs) Handles menuDelete.Click

        Dim OkToDelete As Boolean
        If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub
        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub
        Dim MyHierarchy As Heirarchy

        Select Case mvarDisplayMode
            Case DisplayModeEnum.Measures

                ' In Measures mode, nothing is deleted unless the measure level is set.
                If mvarMeasureLevel IsNot Nothing Then
                    Dim MyTagData As Boolean = True

                    Select Case True

                        Case MyTagData = (Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(CPMeasureGroup))
                            Dim MyMeasureGroup As CPMeasureGroup = Me.TreeViewControl.SelectedNode.Tag
                            If MyMeasureGroup Is Nothing Then Exit Sub

                            ' The prompt is the quoted name, a line break, then the localized
                            ' deletion warning.
                            Dim MyMsg As String = "'" & MyMeasureGroup.Name & "'"
                            MyMsg = MyMsg & vbCrLf & My.Resources.CubePlayerLocalization.Z00011_WILL_BE_DELETED
                            OkToDelete = MessageBox.Show(MyMsg, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
                            If OkToDelete Then
                                ' Measure groups are removed through the measure level; measures
                                ' are removed through their own group.
                                Dim DoRemove As Boolean = mvarMeasureLevel.RemoveMeasureGroup(MyMeasureGroup)
                                If DoRemove Then Me.TreeViewControl.SelectedNode.Remove()
                            End If


                        Case MyTagData = (Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(Measure) AndAlso (mvarMeasureLevel IsNot Nothing))
                            Dim MyMeasure As Measure = Me.TreeViewControl.SelectedNode.Tag
                            Dim MyMeasureGroup As CPMeasureGroup = MyMeasure.MeasureGroup
                            If MyMeasure Is Nothing Then Exit Sub
                            If MyMeasureGroup Is Nothing Then Exit Sub
                            Dim MyMsg As String = "'" & MyMeasure.Name & "'"
                            MyMsg = MyMsg & vbCrLf & My.Resources.CubePlayerLocalization.Z00011_WILL_BE_DELETED
                            OkToDelete = MessageBox.Show(MyMsg, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
                            If OkToDelete Then
                                Dim DoRemove As Boolean = MyMeasureGroup.RemoveMeasure(MyMeasure)
                                If DoRemove Then Me.TreeViewControl.SelectedNode.Remove()
                            End If

                    End Select

                End If

            ' In All and Standard modes, only local calculated members and sets are handled, each
            ' removed from the hierarchy that owns it.
            Case DisplayModeEnum.All, DisplayModeEnum.Standard
                Dim MyTagData As Boolean = True

                Select Case True

                    Case MyTagData = (Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(LocalCalculatedMember))
                        Dim MyLCMember As LocalCalculatedMember = Me.TreeViewControl.SelectedNode.Tag
                        MyHierarchy = MyLCMember.Heirarchy
                        If MyHierarchy Is Nothing Then Exit Sub
                        If MyLCMember Is Nothing Then Exit Sub
                        Dim MyMsg As String = "'" & MyLCMember.Name & "'"
                        MyMsg = MyMsg & vbCrLf & My.Resources.CubePlayerLocalization.Z00011_WILL_BE_DELETED
                        OkToDelete = MessageBox.Show(MyMsg, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
                        If OkToDelete Then
                            Dim DoRemove As Boolean = MyHierarchy.RemoveLocalCalculatedMember(MyLCMember)
                            If DoRemove Then Me.TreeViewControl.SelectedNode.Remove()
                        End If

                    Case MyTagData = (Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(LocalCalculatedSet))
                        Dim MySetMember As LocalCalculatedSet = Me.TreeViewControl.SelectedNode.Tag
                        MyHierarchy = MySetMember.Heirarchy
                        If MyHierarchy Is Nothing Then Exit Sub
                        If MySetMember Is Nothing Then Exit Sub
                        Dim MyMsg As String = "'" & MySetMember.Name & "'"
                        MyMsg = MyMsg & vbCrLf & My.Resources.CubePlayerLocalization.Z00011_WILL_BE_DELETED
                        OkToDelete = MessageBox.Show(MyMsg, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
                        If OkToDelete Then
                            Dim DoRemove As Boolean = MyHierarchy.RemoveLocalCalculatedSet(MySetMember)
                            If DoRemove Then Me.TreeViewControl.SelectedNode.Remove()
                        End If
                End Select

            ' In NamedSets mode, a group is removed from its cube and a named set from its group.
            ' An object whose owner is Nothing is skipped.
            Case DisplayModeEnum.NamedSets
                Dim MyTagData As Boolean = True

                Select Case True

                    Case MyTagData = (Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(NamedSetGroup))
                        Dim MyNamedSetGroup As NamedSetGroup = Me.TreeViewControl.SelectedNode.Tag
                        If MyNamedSetGroup Is Nothing Then Exit Sub
                        If MyNamedSetGroup.Cube Is Nothing Then Exit Sub

                        Dim MyMsg As String = "'" & MyNamedSetGroup.Name & "'"
                        MyMsg = MyMsg & vbCrLf & My.Resources.CubePlayerLocalization.Z00011_WILL_BE_DELETED
                        OkToDelete = MessageBox.Show(MyMsg, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
                        If OkToDelete Then
                            Dim DoRemove As Boolean = MyNamedSetGroup.Cube.RemoveNamedSetGroup(MyNamedSetGroup)
                            If DoRemove Then Me.TreeViewControl.SelectedNode.Remove()
                        End If

                    Case MyTagData = (Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(NamedSet))
                        Dim MyNamedSet As NamedSet = Me.TreeViewControl.SelectedNode.Tag
                        If MyNamedSet Is Nothing Then Exit Sub
                        If MyNamedSet.NamedSetGroup Is Nothing Then Exit Sub

                        Dim MyMsg As String = "'" & MyNamedSet.Name & "'"
                        MyMsg = MyMsg & vbCrLf & My.Resources.CubePlayerLocalization.Z00011_WILL_BE_DELETED
                        OkToDelete = MessageBox.Show(MyMsg, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
                        If OkToDelete Then
                            Dim DoRemove As Boolean = MyNamedSet.NamedSetGroup.RemoveNamedSet(MyNamedSet)
                            If DoRemove Then Me.TreeViewControl.SelectedNode.Remove()
                        End If

                    Case MyTagData = (Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(CPInnerQuery))

                        Dim MyCPInnerQuery As CPInnerQuery = Me.TreeViewControl.SelectedNode.Tag
                        If MyCPInnerQuery Is Nothing Then Exit Sub
                        Dim MyMsg As String = "'" & MyCPInnerQuery.Name & "' "
                        MyMsg &= vbCrLf & My.Resources.CubePlayerLocalization.Z00011_WILL_BE_DELETED
                        OkToDelete = MessageBox.Show(MyMsg, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
                        If OkToDelete Then
                        End If

                    Case MyTagData = (Me.TreeViewControl.SelectedNode.Tag.GetType Is GetType(CPInnerQueryGroup))

                        Dim MyCPInnerQueryGroup As CPInnerQueryGroup = Me.TreeViewControl.SelectedNode.Tag
                        If MyCPInnerQueryGroup Is Nothing Then Exit Sub
                        Dim MyMsg As String = "'" & MyCPInnerQueryGroup.Name & "' "
                        MyMsg &= vbCrLf & My.Resources.CubePlayerLocalization.Z00011_WILL_BE_DELETED
                        OkToDelete = MessageBox.Show(MyMsg, "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
                        If OkToDelete Then
                        End If

                End Select

        End Select

    End Sub

    ''' <summary>
    ''' Read when PreparePopupMenu builds the menu and again on each node press. Changing it adds or
    ''' removes no Insert item until the menu is rebuilt.
    ''' </summary>
    Public Property AllowExtendedMenu() As Boolean
        Get
            AllowExtendedMenu = mvarAllowExtendedMenu
        End Get
        Set(ByVal Value As Boolean)
            mvarAllowExtendedMenu = Value
        End Set
    End Property

    'CUBE LEVEL MENU
    Private Sub OnMenuCopyLevel(ByVal MySender As Object, ByVal e As EventArgs)
        ' Copies the level's member set expression to the clipboard and reports it. For example, a
        ' level whose UniqueName is [Time].[Year] yields [Time].[Year].Members.
        If MySender Is Nothing Then Exit Sub
        ' Only a sender of exactly ToolStripMenuItem type is accepted, and its Tag must hold the
        ' Level set by PrepareExtendedLevelMenuExternal.
        If MySender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim MyMenu As ToolStripMenuItem
        MyMenu = CType(MySender, ToolStripMenuItem)
        If MyMenu Is Nothing Then Exit Sub
        If MyMenu.Tag Is Nothing Then Exit Sub
        Clipboard.SetText(CType(MyMenu.Tag, Level).UniqueName & ".Members", TextDataFormat.UnicodeText)
        ' Raises AddSelectedItem with the clipboard text just written.
        FireDataInBufferEvent()
    End Sub
    ''' <summary>
    ''' Fills MyMenu with eighteen set-function items in seven groups split by six separators, each
    ''' wired to OnMenuCreateInnerSetFunction. The items carry no Tag; the caller sets the level on
    ''' the parent item's Tag.
    ''' </summary>
    Private Sub PrepareInnerSetFunction(ByRef MyMenu As ToolStripMenuItem)
        Try

            Dim MySubMenu As ToolStripMenuItem

            MySubMenu = New ToolStripMenuItem("TopCount")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)

            MySubMenu = New ToolStripMenuItem("TopPercent")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)

            MySubMenu = New ToolStripMenuItem("TopSum")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)


            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            MySubMenu = New ToolStripMenuItem("Isolate")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)

            MySubMenu = New ToolStripMenuItem("Remove")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)

            MySubMenu = New ToolStripMenuItem("Filter")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)


            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            MySubMenu = New ToolStripMenuItem("Order")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)

            MySubMenu = New ToolStripMenuItem("OrderByABC")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)

            MySubMenu = New ToolStripMenuItem("Hierarchize")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)


            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            MySubMenu = New ToolStripMenuItem("Head")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)

            MySubMenu = New ToolStripMenuItem("Tail")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)

            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            MySubMenu = New ToolStripMenuItem("BottomCount")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)

            MySubMenu = New ToolStripMenuItem("BottomPercent")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)

            MySubMenu = New ToolStripMenuItem("BottomSum")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)

            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            MySubMenu = New ToolStripMenuItem("DDLevel")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)


            MyMenu.DropDownItems.Add(New ToolStripSeparator)


            MySubMenu = New ToolStripMenuItem("ParallelPeriods")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)

            MySubMenu = New ToolStripMenuItem("VisualTotals")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)


            MySubMenu = New ToolStripMenuItem("NonEmpty")
            AddHandler MySubMenu.Click, AddressOf OnMenuCreateInnerSetFunction
            MyMenu.DropDownItems.Add(MySubMenu)

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' The clicked function item itself is passed as MyData, and its Text names the function.
    ''' </summary>
    Private Sub OnMenuCreateInnerSetFunction(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent PropertyChanged(Me, PropertyEnum.CopyLevelFunction, sender)
    End Sub

    ''' <summary>
    ''' Passes the clicked Select item, whose Tag is the level, as CopySearchLevelMembers.
    ''' </summary>
    Private Sub OnMenuSearchLevelMembers(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent PropertyChanged(Me, PropertyEnum.CopySearchLevelMembers, sender)
    End Sub

    ''' <summary>
    ''' Rebuilds the Insert dropdown for a level. It holds a caption item that copies the level's
    ''' Members expression, the inner set functions submenu, and a Select item, with separators
    ''' between them; each of the three carries the level in its Tag.
    ''' </summary>
    Private Sub PrepareExtendedLevelMenuExternal(ByRef MyLevel As Level, ByRef MyMenu As ToolStripMenuItem)
        Try
            ' The same menuCopy is reused for every selection, so its previous dropdown is cleared
            ' first.
            MyMenu.DropDownItems.Clear()

            ' The icon index is derived from the level depth through IconHelper.
            Dim MySubMenu As New ToolStripMenuItem(MyLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf OnMenuCopyLevel)
            MySubMenu.Tag = MyLevel
            MyMenu.DropDownItems.Add(MySubMenu)

            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            MySubMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.Z00004_INNER_FUNCTIONS)
            MySubMenu.Tag = MyLevel
            PrepareInnerSetFunction(MySubMenu)
            MyMenu.DropDownItems.Add(MySubMenu)

            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            MySubMenu = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_SELECT, ImageList16.Images(157), AddressOf OnMenuSearchLevelMembers)
            MySubMenu.Tag = MyLevel
            MyMenu.DropDownItems.Add(MySubMenu)

        Catch ex As Exception

        End Try
    End Sub
    'END CUBE LEVEL MENU

    Private Sub OnMenuCopyMember(ByVal MySender As Object, ByVal e As EventArgs)
        ' Copies the member's unique name unchanged. The handlers below copy the same name with
        ' .PrevMember, .NextMember, .FirstChild, .LastChild or .CHILDREN appended.
        If MySender Is Nothing Then Exit Sub
        If MySender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim MyMenu As ToolStripMenuItem
        MyMenu = CType(MySender, ToolStripMenuItem)
        If MyMenu Is Nothing Then Exit Sub
        If MyMenu.Tag Is Nothing Then Exit Sub
        Clipboard.SetText(CType(MyMenu.Tag, Member).UniqueName, TextDataFormat.UnicodeText)
        FireDataInBufferEvent()
    End Sub

    ''' <summary>
    ''' For example, a member whose UniqueName is [Product].[A] copies [Product].[A].PrevMember.
    ''' </summary>
    Private Sub OnMenuCopyPreviousMember(ByVal MySender As Object, ByVal e As EventArgs)
        If MySender Is Nothing Then Exit Sub
        If MySender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim MyMenu As ToolStripMenuItem
        MyMenu = CType(MySender, ToolStripMenuItem)
        If MyMenu Is Nothing Then Exit Sub
        If MyMenu.Tag Is Nothing Then Exit Sub
        Clipboard.SetText(CType(MyMenu.Tag, Member).UniqueName & ".PrevMember", TextDataFormat.UnicodeText)
        FireDataInBufferEvent()
    End Sub

    ''' <summary>
    ''' Same checks as above, appending .NextMember.
    ''' </summary>
    Private Sub OnMenuCopyNextMember(ByVal MySender As Object, ByVal e As EventArgs)
        If MySender Is Nothing Then Exit Sub
        If MySender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim MyMenu As ToolStripMenuItem
        MyMenu = CType(MySender, ToolStripMenuItem)
        If MyMenu Is Nothing Then Exit Sub
        If MyMenu.Tag Is Nothing Then Exit Sub
        Clipboard.SetText(CType(MyMenu.Tag, Member).UniqueName & ".NextMember", TextDataFormat.UnicodeText)
        FireDataInBufferEvent()
    End Sub

    ''' <summary>
    ''' Same checks as above, appending .FirstChild.
    ''' </summary>
    Private Sub OnMenuCopyFirstChildMember(ByVal MySender As Object, ByVal e As EventArgs)
        If MySender Is Nothing Then Exit Sub
        If MySender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim MyMenu As ToolStripMenuItem
        MyMenu = CType(MySender, ToolStripMenuItem)
        If MyMenu Is Nothing Then Exit Sub
        If MyMenu.Tag Is Nothing Then Exit Sub
        Clipboard.SetText(CType(MyMenu.Tag, Member).UniqueName & ".FirstChild", TextDataFormat.UnicodeText)
        FireDataInBufferEvent()
    End Sub

    ''' <summary>
    ''' Same checks as above, appending .LastChild.
    ''' </summary>
    Private Sub OnMenuCopyLastChildMember(ByVal MySender As Object, ByVal e As EventArgs)
        If MySender Is Nothing Then Exit Sub
        If MySender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim MyMenu As ToolStripMenuItem
        MyMenu = CType(MySender, ToolStripMenuItem)
        If MyMenu Is Nothing Then Exit Sub
        If MyMenu.Tag Is Nothing Then Exit Sub
        Clipboard.SetText(CType(MyMenu.Tag, Member).UniqueName & ".LastChild", TextDataFormat.UnicodeText)
        FireDataInBufferEvent()
    End Sub

    ''' <summary>
    ''' Same checks as above, appending .CHILDREN in upper case.
    ''' </summary>
    Private Sub OnMenuCopyChildren(ByVal MySender As Object, ByVal e As EventArgs)
        If MySender Is Nothing Then Exit Sub
        If MySender.GetType IsNot GetType(ToolStripMenuItem) Then Exit Sub
        Dim MyMenu As ToolStripMenuItem
        MyMenu = CType(MySender, ToolStripMenuItem)
        If MyMenu Is Nothing Then Exit Sub
        If MyMenu.Tag Is Nothing Then Exit Sub
        Clipboard.SetText(CType(MyMenu.Tag, Member).UniqueName & ".CHILDREN", TextDataFormat.UnicodeText)
        FireDataInBufferEvent()
    End Sub

    ''' <summary>
    ''' Passes the clicked level item, whose Tag is a Level below the member, as
    ''' CopyDrillDownMemberDescendantLevel.
    ''' </summary>
    Private Sub DrillDownMemberDescendantLevel(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent PropertyChanged(Me, PropertyEnum.CopyDrillDownMemberDescendantLevel, sender)
    End Sub

    ''' <summary>
    ''' Rebuilds the Insert dropdown for a member. It starts with the member's own unique name, then
    ''' adds PrevMember and NextMember when its level has more than one member. When the member has
    ''' children and a level below, it also adds FirstChild, LastChild, CHILDREN and one drill item
    ''' per lower level.
    ''' </summary>
    Private Sub PrepareExtendedMemberMenuExternal(ByRef MyMember As Member, ByRef MyMenu As ToolStripMenuItem)
        Try
            MyMenu.DropDownItems.Clear()
            Dim MyLevel As Level

            Dim MySubMenu As New ToolStripMenuItem(MyMember.MemberCaption, ImageList16Olap.Images(33), AddressOf OnMenuCopyMember)
            MySubMenu.Tag = MyMember
            MyMenu.DropDownItems.Add(MySubMenu)

            ' Sibling navigation is offered only when the member's level holds more than one
            ' member.
            If MyMember.Level.Cardinality > 1 Then
                MyMenu.DropDownItems.Add(New ToolStripSeparator)

                MySubMenu = New ToolStripMenuItem("PrevMember", ImageList16Olap.Images(33), AddressOf OnMenuCopyPreviousMember)
                MySubMenu.Tag = MyMember
                MyMenu.DropDownItems.Add(MySubMenu)

                MySubMenu = New ToolStripMenuItem("NextMember", ImageList16Olap.Images(33), AddressOf OnMenuCopyNextMember)
                MySubMenu.Tag = MyMember
                MyMenu.DropDownItems.Add(MySubMenu)
            End If

            ' Without children or a lower level, the dropdown ends after the navigation items.
            If MyMember.Level Is Nothing Then Exit Sub
            If MyMember.ChildCount <= 0 Then Exit Sub
            If MyMember.Level.NextLevel Is Nothing Then Exit Sub

            ' A count of 1 means only the caption item exists, so a separator goes before the
            ' child items. With cardinality 1 the result is caption, separator, FirstChild; with
            ' cardinality 5 it is caption, separator, PrevMember, NextMember, FirstChild, with no
            ' second separator.
            If MyMenu.DropDownItems.Count = 1 Then
                MyMenu.DropDownItems.Add(New ToolStripSeparator)
            End If

            MySubMenu = New ToolStripMenuItem("FirstChild", ImageList16Olap.Images(33), AddressOf OnMenuCopyFirstChildMember)
            MySubMenu.Tag = MyMember
            MyMenu.DropDownItems.Add(MySubMenu)

            MySubMenu = New ToolStripMenuItem("LastChild", ImageList16Olap.Images(33), AddressOf OnMenuCopyLastChildMember)
            MySubMenu.Tag = MyMember
            MyMenu.DropDownItems.Add(MySubMenu)


            MyLevel = MyMember.Level.NextLevel
            ' Su Microsoft SQL Server Analysis Services, per non creare liste vuote ad ogni drill down, aggiunge solo i successori gerarchici del membro selezionato
            ' Se membro presenta figli
            ' prepara lista per Members e DrillDown Descendant Level

            MySubMenu = New ToolStripMenuItem("Children".ToUpper, ImageList16Olap.Images(33), AddressOf OnMenuCopyChildren)
            MySubMenu.Tag = MyMember
            MyMenu.DropDownItems.Add(MySubMenu)
            MyMenu.DropDownItems.Add(New ToolStripSeparator)

            ' Walks NextLevel to the bottom, adding one item per level. For example, a member on a
            ' Year level above Quarter and Month levels gets a Quarter item and a Month item.
            Do While Not MyLevel Is Nothing
                MySubMenu = New ToolStripMenuItem(MyLevel.Caption, ImageList16Olap.Images(IconHelper.GetLevelIconIndex(MyLevel.Depth)), AddressOf DrillDownMemberDescendantLevel)
                MySubMenu.Tag = MyLevel
                MyMenu.DropDownItems.Add(MySubMenu)
                If MyLevel.NextLevel IsNot Nothing Then
                    MyLevel = MyLevel.NextLevel
                Else
                    MyLevel = Nothing
                End If

            Loop

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reports the clipboard text as AddSelectedItem, so that kind carries either a tree object
    ''' from a double click or a string from an Insert command.
    ''' </summary>
    Private Sub FireDataInBufferEvent()
        RaiseEvent PropertyChanged(Me, PropertyEnum.AddSelectedItem, Clipboard.GetText)
    End Sub

End Class
End Namespace
