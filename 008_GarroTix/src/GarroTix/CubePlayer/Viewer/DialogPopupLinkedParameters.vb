' Builds a modal-style dialog for linking query parameters across a dashboard's panels.
' InitialiseControlState creates the popup menus, fills TreeViewSource with a Groups > Panels >
' Parameters > Linked Parameters hierarchy, and lists the dashboard's existing linked parameters
' as clones in ListViewSource. Linking happens by dragging a list item onto a parameter node, or
' by choosing the parameter from the Link Parameter submenu. Either way DropItemOnTreeView shows
' the link, and RebuildLinkedParameter recomputes the source parameter's links from what the tree
' shows. Mouse handlers record the clicked node or item in fields that the menu, drag and delete
' handlers read later. The OK button writes the list's parameters back to the dashboard.
Imports System.Windows.Forms
Imports C1.Win.C1Flexgrid
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports GarroTix.Connectors.MSOlap80.ADOMD_Commons
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ModelStructure
Imports GarroTix.Connectors.MSOlap80.Definitions
Imports GarroTix.Connectors.MSOlap80.Errors

Namespace GarroTix.CubePlayer.Viewer
Public Class DialogPopupLinkedParameters
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Dashboard passed to the constructor; it supplies the tree root, the existing linked
    ''' parameters and the target for AddLinkedParameters on OK.
    ''' </summary>
    Private mvarDashBoard As QueryDashBoard
    ''' <summary>
    ''' Tree node last hit by a mouse-down on TreeViewSource, or Nothing when the click missed a
    ''' tagged node; read by the double-click, mouse-up, Add and Delete handlers.
    ''' </summary>
    Private mvarSelectedNode As TreeNode
    ''' <summary>
    ''' List item last hit by a mouse-down on ListViewSource; it is the parameter that Delete
    ''' removes and that OnLinkParameter links.
    ''' </summary>
    Private mvarSelectedListItem As ListViewItem
    ''' <summary>
    ''' Parameter node under the cursor during the last DragOver; DropItemOnTreeView uses it as the
    ''' drop target, so DragOver must run before DragDrop.
    ''' </summary>
    Private mvarSelectedDestinationNode As TreeNode
    ''' <summary>
    ''' WithEvents lets the Handles clauses attach once InitialiseControlState assigns these items;
    ''' until then they are Nothing.
    ''' </summary>
    Private WithEvents MenuAdd As ToolStripMenuItem
    Private WithEvents MenuDelete As ToolStripMenuItem
    Private WithEvents MenuLink As ToolStripMenuItem
    ''' <summary>
    ''' True only after the OK button runs; Cancel and the initial state leave it False.
    ''' </summary>
    Private mvarDialogOk As Boolean
    ''' <summary>
    ''' Clipboard format name accepted in the last DragOver; DragDrop reads the data back with this
    ''' same string.
    ''' </summary>
    Private mvarFormatString As String = ""

    ''' <summary>
    ''' The dashboard reference is only stored here; the tree, list and menus stay empty until
    ''' InitialiseControlState runs.
    ''' </summary>
    Public Sub New(ByRef MyDashBoard As QueryDashBoard)
        MyBase.New()
        'Chiamata richiesta da Progettazione Windows Form.
        Me.InitializeComponent()
        mvarDashBoard = MyDashBoard
        Try
            ' Column takes 90% of the list's width, e.g. a 300 px list gives a 270 px column.
            Me.CHSource.Width = CInt(Me.ListViewSource.Width * 0.9)
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_LINKED_PARAMETERS_CAPTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_LINKED_PARAMETERS_TITLE
            Me.LabelAvailable.Text = My.Resources.CubePlayerLocalization.ELEMENT_AVAILABLE_PARAMETERS
            Me.LabelSelected.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECTED_PARAMETERS
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ' Any failure while loading captions or images is swallowed, so the dialog still opens
            ' with designer defaults.
            Me.ButtonHelp.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexHelp)
            Me.ButtonOk.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexAccept)
            Me.ButtonCancel.Image = FormMain.MainForm.ImageList16.Images(ImageIndexes.ImageIndexCancel)
            Me.Icon = FormMain.MainForm.Icon

        Catch ex As Exception

        End Try
        ' KeyPreview routes Enter, Escape and F1 to the form's KeyDown handler before the focused
        ' control sees them.
        Me.KeyPreview = True

        'Add any initialization after the InitializeComponent() call.                           
        Me.InitColors()
    End Sub

    ''' <summary>
    ''' Matches the visual style to the active ToolStrip renderer; the background ends up white on
    ''' every path, including when an exception occurs.
    ''' </summary>
    Public Sub InitColors()
        'Controllo sul tipo di Renderer attivo, per modificare lo stile:
        Try
            ' Each case compares exact types with Is, so a renderer derived from one of these
            ' classes falls through to the Blue default.
            Select Case True
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End Select

            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub

    ''' <summary>
    ''' Returns the dashboard given to the constructor.
    ''' </summary>
    Public ReadOnly Property QueryDashBoard() As QueryDashBoard
        Get
            Return mvarDashBoard
        End Get
    End Property

    ''' <summary>
    ''' Lets the caller tell an OK close from Cancel or Escape once the dialog is hidden.
    ''' </summary>
    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

#Region "Private Methods"

    ''' <summary>
    ''' Adds one root node for the active dashboard and fills its subtree; it exits early if the
    ''' form or tree is disposed, in design mode, or when no solution client or temporary dashboard
    ''' list exists.
    ''' </summary>
    Private Sub AddSourceQueryDashBoard()
        If Me.IsDisposed Then Exit Sub
        If Me.DesignMode Then Exit Sub
        If Me.TreeViewSource.IsDisposed Then Exit Sub
        Me.TreeViewSource.SelectedNode = Nothing
        ' These checks run before BeginUpdate, so every path that begins an update also reaches
        ' EndUpdate.
        If FormMain.MainForm.SolutionClient Is Nothing Then Exit Sub
        If FormMain.MainForm.SolutionClient.TempQueryDashBoards Is Nothing Then Exit Sub

        ' BeginUpdate and EndUpdate suppress repainting while the whole subtree is built.
        Me.TreeViewSource.BeginUpdate()

        ' The root node's Tag holds the dashboard, which is the type AddQueryDashBoardsGroups
        ' requires before it does anything.
        Dim RootNode As New TreeNode(Me.QueryDashBoard.ItemName, 114, 114)
        RootNode.Tag = mvarDashBoard
        Me.TreeViewSource.Nodes.Add(RootNode)

        'Scorro ai gruppi / Panels (ricorsivamente)
        Me.AddQueryDashBoardsGroups(RootNode)

        RootNode.Expand()


        Me.TreeViewSource.EndUpdate()


    End Sub

    ''' <summary>
    ''' Rebuilds a dashboard node's children as a Groups folder with one node per group. It also
    ''' adds a matching submenu under MenuLink for each group, so MenuLink must already exist.
    ''' </summary>
    Private Sub AddQueryDashBoardsGroups(ByVal MyRootNode As TreeNode, Optional ByVal MyIncludeParameters As Boolean = True)
        If MyRootNode Is Nothing Then Exit Sub
        If MyRootNode.Tag Is Nothing Then Exit Sub
        If Not MyRootNode.Tag.GetType() Is GetType(QueryDashBoard) Then Exit Sub

        ' Existing children are cleared, so calling this again replaces the subtree instead of
        ' duplicating it; the MenuLink items are not cleared.
        MyRootNode.Nodes.Clear()

        ' The folder is added before the emptiness checks, so a dashboard without groups still
        ' shows an empty, untagged Groups folder.
        Dim FoldersNode As TreeNode = MyRootNode.Nodes.Add("Groups")
        FoldersNode.ImageIndex = 0
        FoldersNode.SelectedImageIndex = 0

        Dim MyControlItem As QueryDashBoard = DirectCast(MyRootNode.Tag, QueryDashBoard)

        If MyControlItem.QueryDashBoardGroups Is Nothing Then Exit Sub
        If MyControlItem.QueryDashBoardGroups.Count <= 0 Then Exit Sub

        FoldersNode.Tag = MyControlItem.QueryDashBoardGroups

        ' Each group gets a tree node tagged with the group and a menu item; both are passed on so
        ' panels are added under each.
        For Each MyQueryDashBoardGroup As QueryDashBoardGroup In MyControlItem.QueryDashBoardGroups

            Dim MenuQueryDashBoardGroup As New ToolStripMenuItem(MyQueryDashBoardGroup.ItemName)
            MenuQueryDashBoardGroup.Image = FormMain.MainForm.ImageList16.Images(107)
            Me.MenuLink.DropDownItems.Add(MenuQueryDashBoardGroup)

            Dim TempNode As TreeNode = FoldersNode.Nodes.Add(MyQueryDashBoardGroup.ItemName)
            TempNode.ImageIndex = 107
            TempNode.SelectedImageIndex = 107
            TempNode.Tag = MyQueryDashBoardGroup
            AddQueryDashBoardsPanels(TempNode, MenuQueryDashBoardGroup, MyIncludeParameters)
        Next
        ' ExpandAll opens every level below Groups, so all panels, parameters and existing links
        ' are visible at once.
        FoldersNode.ExpandAll()
    End Sub

    ''' <summary>
    ''' Same pattern as the group level: it adds a Panels folder under a group node, then one node
    ''' and one submenu item per panel, each with its parameters.
    ''' </summary>
    Private Sub AddQueryDashBoardsPanels(ByVal MyRootNode As TreeNode, ByRef MyGroupMenuCommand As ToolStripMenuItem, Optional ByVal MyIncludeParameters As Boolean = True)
        If MyRootNode Is Nothing Then Exit Sub
        If MyRootNode.Tag Is Nothing Then Exit Sub
        If Not MyRootNode.Tag.GetType() Is GetType(QueryDashBoardGroup) Then Exit Sub

        MyRootNode.Nodes.Clear()

        ' As with Groups, the folder exists even when the group has no panels.
        Dim FoldersNode As TreeNode = MyRootNode.Nodes.Add("Panels")
        FoldersNode.ImageIndex = 0
        FoldersNode.SelectedImageIndex = 0

        Dim MyControlItem As QueryDashBoardGroup = DirectCast(MyRootNode.Tag, QueryDashBoardGroup)

        If MyControlItem.QueryDashBoardPanels Is Nothing Then Exit Sub

        If MyControlItem.QueryDashBoardPanels.Count <= 0 Then Exit Sub

        FoldersNode.Tag = MyControlItem.QueryDashBoardPanels

        For Each MyQueryDashBoardPanel As QueryDashBoardPanel In MyControlItem.QueryDashBoardPanels

            Dim MenuQueryDashBoardPanel As New ToolStripMenuItem(MyQueryDashBoardPanel.ItemName)
            MenuQueryDashBoardPanel.Image = FormMain.MainForm.ImageList16.Images(108)
            ' Panel items nest inside the group's item, so the Link Parameter menu mirrors the
            ' tree: group, then panel, then parameter.
            MyGroupMenuCommand.DropDownItems.Add(MenuQueryDashBoardPanel)

            Dim TempNode As TreeNode = FoldersNode.Nodes.Add(MyQueryDashBoardPanel.ItemName)
            TempNode.ImageIndex = 108
            TempNode.SelectedImageIndex = 108
            TempNode.Tag = MyQueryDashBoardPanel
            'Parameters
            Dim TempQueryParametersFolder As New TreeNode("Parameters", 0, 0)
            TempQueryParametersFolder.Tag = MyQueryDashBoardPanel.QueryParameters
            TempNode.Nodes.Add(TempQueryParametersFolder)
            AddQueryParameters(MyQueryDashBoardPanel, MenuQueryDashBoardPanel, TempQueryParametersFolder, MyIncludeParameters)
        Next
    End Sub

    ''' <summary>
    ''' Adds a node and a Link Parameter menu entry for each parameter of a panel; it exits silently
    ''' when the panel has no parameters.
    ''' </summary>
    Private Sub AddQueryParameters(ByVal MyQueryDashBoardPanel As QueryDashBoardPanel, ByRef MyPanelMenuCommand As ToolStripMenuItem, ByVal MyParametersNode As TreeNode, Optional ByVal MyIncludeParameters As Boolean = True)
        If MyQueryDashBoardPanel.QueryParameters Is Nothing Then Exit Sub
        If MyQueryDashBoardPanel.QueryParameters.Count <= 0 Then Exit Sub
        Dim MenuItemParameter As ToolStripMenuItem

        For Each MyParam As QueryParameter In MyQueryDashBoardPanel.QueryParameters
            Dim TempNode As New TreeNode(MyParam.MdxParameterName, 103, 103)
            TempNode.Tag = MyParam
            MyParametersNode.Nodes.Add(TempNode)
            'Create a MenuItem for the Active DashBoard List
            MenuItemParameter = New ToolStripMenuItem(MyParam.MdxParameterName, FormMain.MainForm.ImageList16.Images(103), AddressOf OnLinkParameter)
            MenuItemParameter.Tag = TempNode
            MyPanelMenuCommand.DropDownItems.Add(MenuItemParameter)

            ' With the default True, every parameter node gets a Linked Parameters child. That
            ' child makes parameter nodes non-leaf, which is how the mouse and drag handlers tell
            ' them apart from leaf link entries.
            If MyIncludeParameters Then
                'Linked Parameters
                Dim TempNodeLinked As New TreeNode("Linked Parameters", 0, 0)
                TempNodeLinked.Tag = MyParam.LinkedParameters
                TempNode.Nodes.Add(TempNodeLinked)
                Me.AddLinkedParameters(MyParam, TempNodeLinked)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Finds which of the dashboard's linked parameters already link to MyParameter and adds one
    ''' leaf node per match under MyParametersNode. Any exception stops the scan and leaves the
    ''' nodes added so far.
    ''' </summary>
    Private Sub AddLinkedParameters(ByVal MyParameter As QueryParameter, ByVal MyParametersNode As TreeNode)
        Dim MyGroupName As String = String.Empty
        Dim MyPanelName As String = String.Empty

        Dim MyTemp As QueryParameter
        Dim MyTempNode As TreeNode


        Try

            ' With no linked parameters on the dashboard there is nothing to show, and the Linked
            ' Parameters folder stays empty.
            If mvarDashBoard Is Nothing Then Exit Sub
            If mvarDashBoard.LinkedParameters Is Nothing Then Exit Sub
            If mvarDashBoard.LinkedParameters.Count <= 0 Then Exit Sub

            ' The target's parent is cast to a panel, so the group and panel names used for
            ' matching come from the owning panel.
            MyGroupName = DirectCast(MyParameter.Parent, QueryDashBoardPanel).QueryDashBoardGroup.ItemName
            MyPanelName = DirectCast(MyParameter.Parent, QueryDashBoardPanel).ItemName

            ' Outer loop walks the source parameters; the inner loop walks each source's link list
            ' looking for an entry that is this target.
            For Each obj In mvarDashBoard.LinkedParameters
                If obj.GetType() Is GetType(QueryParameter) Then
                    MyTemp = DirectCast(obj, QueryParameter)
                    If Not MyTemp.Parent Is Nothing Then
                        If Not MyTemp.LinkedParameters Is Nothing Then
                            If MyTemp.LinkedParameters.Count > 0 Then
                                For Each MyLinkedParam In MyTemp.LinkedParameters
                                    If MyLinkedParam.GetType() Is GetType(QueryParameter) Then
                                        Dim MyTempParameter As QueryParameter = DirectCast(MyLinkedParam, QueryParameter)
                                        Dim mytemppanel As QueryDashBoardPanel
                                        If Not MyTempParameter.Parent Is Nothing Then
                                            mytemppanel = DirectCast(MyTempParameter.Parent, QueryDashBoardPanel)
                                        Else
                                            mytemppanel = Nothing
                                        End If
                                        If Not mytemppanel Is Nothing Then
                                            ' A link entry matches when its group, panel and
                                            ' parameter names all equal the target's, compared
                                            ' case-insensitively via ToUpper.
                                            If mytemppanel.QueryDashBoardGroup.ItemName.ToUpper.Equals(MyGroupName.ToUpper) AndAlso mytemppanel.ItemName.ToUpper.Equals(MyPanelName.ToUpper) AndAlso MyTempParameter.MdxParameterName.ToUpper.Equals(MyParameter.MdxParameterName.ToUpper) Then
                                                Dim TempParameter As String = MyTemp.MdxParameterName
                                                TempParameter &= "("
                                                TempParameter &= DirectCast(MyTemp.Parent, QueryDashBoardPanel).ItemName & "."
                                                TempParameter &= DirectCast(MyTemp.Parent, QueryDashBoardPanel).QueryDashBoardGroup.ItemName
                                                TempParameter &= ")"
                                                ' The leaf is labelled with the source's name, e.g.
                                                ' source Year on panel Sales in group Main gives
                                                ' "Year(Sales.Main)"; this is the same label format
                                                ' AddToSourceList gives list items, so deletes and
                                                ' rebuilds can match by text.
                                                MyTempParameter.FriendlyName = TempParameter
                                                MyTempNode = New TreeNode(MyTempParameter.FriendlyName, 103, 103)
                                                MyTempNode.Tag = MyTempParameter
                                                MyParametersNode.Nodes.Add(MyTempNode)
                                                ' Exit For leaves only the inner loop, so each
                                                ' source adds at most one leaf for this target while
                                                ' the outer loop continues.
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds a parameter to the selected list as a new clone labelled "Name(Panel.Group)";
    ''' parameters without a parent are ignored.
    ''' </summary>
    Private Sub AddToSourceList(ByVal MyParameter As QueryParameter)
        'Aggiungo alla Lista Sorgente:
        If MyParameter Is Nothing Then Exit Sub
        ' A parent is required because both the clone and the label are built from the owning
        ' panel and its group.
        If MyParameter.Parent Is Nothing Then Exit Sub
        ' Starts False and becomes True only when a list item already represents the same
        ' parameter.
        Dim bFound As Boolean
        'Lo clono, perché serve un nuovo Riferimento:
        MyParameter = MyParameter.Clone(MyParameter.Parent)

        Dim MyPanelParam As QueryDashBoardPanel
        ' The clone's parent is assumed to be a panel; its name and group name form both the
        ' duplicate key and the label.
        MyPanelParam = DirectCast(MyParameter.Parent, QueryDashBoardPanel)

        'Controllo prima se il Parametro è già stato inserito in precedenza.:
        If Me.ListViewSource.Items.Count > 0 Then
            ' A duplicate is an existing item with the same parameter, panel and group names,
            ' compared case-insensitively; the clone made above is then discarded.
            For Each item As ListViewItem In Me.ListViewSource.Items
                If Not item.Tag Is Nothing Then
                    If item.Tag.GetType() Is GetType(QueryParameter) Then
                        Dim MyTempCompare As QueryParameter = DirectCast(item.Tag, QueryParameter)
                        Dim MyTempPanel As QueryDashBoardPanel = Nothing
                        If MyTempCompare.Parent.GetType() Is GetType(QueryDashBoardPanel) Then MyTempPanel = DirectCast(MyTempCompare.Parent, QueryDashBoardPanel)
                        If Not MyTempPanel Is Nothing Then
                            If MyParameter.MdxParameterName.ToUpper.Equals(MyTempCompare.MdxParameterName.ToUpper) AndAlso MyTempPanel.ItemName.ToUpper.Equals(MyPanelParam.ItemName.ToUpper) AndAlso MyTempPanel.QueryDashBoardGroup.ItemName.ToUpper.Equals(MyPanelParam.QueryDashBoardGroup.ItemName.ToUpper) Then
                                bFound = True
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next
        End If

        ' Re-adding a parameter already in the list changes nothing, including the OK button
        ' state.
        If bFound Then Exit Sub

        'Se non è già stato inserito lo faccio adesso:
        Dim newitem As ListViewItem = Me.ListViewSource.Items.Add(MyParameter.MdxParameterName)
        ' The label becomes e.g. "Year(Sales.Main)" and is copied into FriendlyName, which tree
        ' leaves and RebuildLinkedParameter compare against.
        newitem.Text &= "("
        newitem.Text &= MyPanelParam.ItemName & "."
        newitem.Text &= MyPanelParam.QueryDashBoardGroup.ItemName
        newitem.Text &= ")"
        ' FriendlyName is the link between the list and the tree: tree leaves for this parameter
        ' carry the same text.
        MyParameter.FriendlyName = newitem.Text
        newitem.ImageIndex = 103
        newitem.Tag = MyParameter

        ' OK becomes enabled as soon as the list holds at least one item.
        Me.UpdateButtonStatus()
    End Sub

    ''' <summary>
    ''' OK is enabled only when at least one parameter is selected; KeyDown also checks this before
    ''' handling Enter.
    ''' </summary>
    Private Sub UpdateButtonStatus()
        Me.ButtonOk.Enabled = (Me.ListViewSource.Items.Count > 0)
    End Sub
      
    ''' <summary>
    ''' Returns the list item at the point only when the point lies inside the item's own bounds;
    ''' otherwise it returns Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByRef MyListViewControl As ListView) As ListViewItem
        Dim targetListItem As ListViewItem = MyListViewControl.GetItemAt(x, y)
        If Not targetListItem Is Nothing Then

            Dim testPoint As New Point
            testPoint.X = x
            testPoint.Y = y
            ' The Bounds test rejects points outside the item's rectangle even when GetItemAt
            ' returned an item.
            Dim targetBounds As Rectangle = targetListItem.Bounds
            If targetBounds.Contains(testPoint) Then
                Return targetListItem
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Tree version of the hit test: a node counts only when the point falls inside its label
    ''' rectangle, so clicks in the empty part of a row miss.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer, ByRef MyTreeViewControl As TreeView) As TreeNode
        Dim targetNode As TreeNode = MyTreeViewControl.GetNodeAt(x, y)
        If Not targetNode Is Nothing Then

            Dim testPoint As New Point
            testPoint.X = x
            testPoint.Y = y
            Dim targetBounds As Rectangle = targetNode.Bounds
            If targetBounds.Contains(testPoint) Then
                Return targetNode
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Colours a node as selected: control colours while the tree has focus, highlight colours when
    ''' it does not.
    ''' </summary>
    Private Sub PaintSelectedNode(ByRef MyTreeViewControl As TreeView, ByRef MyNode As TreeNode)
        If Not MyNode Is Nothing Then
            If MyTreeViewControl.Focused Then
                MyNode.BackColor = SystemColors.Control
                MyNode.ForeColor = Color.Black
            Else
                MyNode.BackColor = SystemColors.Highlight
                MyNode.ForeColor = Color.White
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recursively walks the tree and removes parameter nodes whose text equals MyName, ignoring
    ''' case. Called with the label of a list item, it removes the link leaves that show that
    ''' parameter.
    ''' </summary>
    Private Sub DeleteLinkedParameter(ByVal MyName As String, Optional ByVal MyNodes As TreeNodeCollection = Nothing)
        'Controllo ricorsivamente le foglie dell'albero.
        'e se trovo un nodo ParameterType lo Rimuovo dell'elenco e dalla proprietà Nodes del mio PES

        Dim tempnode As TreeNode = Nothing

        ' With no collection given, the walk starts at the tree's top-level nodes.
        If MyNodes Is Nothing Then MyNodes = Me.TreeViewSource.Nodes

        ' After a removal, Exit For stops this level, so at most one match is removed per
        ' collection; siblings further on are not checked.
        For Each tempnode In MyNodes
            If Not tempnode.Tag Is Nothing Then
                If tempnode.Tag.GetType() Is GetType(QueryParameter) Then
                    If tempnode.Text.ToUpper.Equals(MyName.ToUpper) Then
                        ' Removing during For Each is followed at once by Exit For, so the
                        ' enumeration is not continued over the changed collection.
                        tempnode.Remove()
                        Exit For
                    End If
                End If
            End If
            If tempnode.Nodes.Count > 0 Then
                Me.DeleteLinkedParameter(MyName, tempnode.Nodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recomputes MyParam.LinkedParameters from the tree: each leaf parameter node whose text
    ''' equals MyParam.FriendlyName adds the parameter it sits under. Callers clear the list first,
    ''' so the result reflects only what the tree shows.
    ''' </summary>
    Private Sub RebuildLinkedParameter(ByVal MyParam As QueryParameter, Optional ByVal MyNodes As TreeNodeCollection = Nothing)
        'Controllo ricorsivamente le foglie dell'albero.

        Dim tempnode As TreeNode = Nothing
        Dim MyTempParam As QueryParameter

        If MyNodes Is Nothing Then MyNodes = Me.TreeViewSource.Nodes

        For Each tempnode In MyNodes
            ' Only nodes tagged with a QueryParameter are considered; folders carry collections or
            ' nothing.
            If Not tempnode.Tag Is Nothing AndAlso tempnode.Tag.GetType() Is GetType(QueryParameter) Then
                MyTempParam = DirectCast(tempnode.Tag, QueryParameter)
                ' Leaves are link entries; parameter nodes themselves always have a Linked
                ' Parameters child and so are skipped here.
                If tempnode.GetNodeCount(False) = 0 Then
                    If tempnode.Text.ToUpper.Equals(MyParam.FriendlyName.ToUpper) Then
                        ' A leaf sits under a Linked Parameters folder, whose parent is the target
                        ' parameter node; that node's Tag is the parameter being linked to.
                        MyParam.LinkedParameters.Add(tempnode.Parent.Parent.Tag)
                        Exit For
                    End If
                End If
            End If
            If tempnode.Nodes.Count > 0 Then
                Me.RebuildLinkedParameter(MyParam, tempnode.Nodes)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets up image lists and the popup menu, then fills the tree and the list from the dashboard.
    ''' Running it again would add a second set of menu items and a second root node.
    ''' </summary>
    Friend Sub InitialiseControlState()
        Me.TreeViewSource.ImageList = FormMain.MainForm.ImageList16
        Me.ListViewSource.SmallImageList = FormMain.MainForm.ImageList16

        ' The menus must be created before AddSourceQueryDashBoard, because building the tree adds
        ' submenus to MenuLink.
        Me.MenuAdd = New ToolStripMenuItem("Add to Selected Parameter List")
        Me.MenuDelete = New ToolStripMenuItem("Delete")
        Me.MenuLink = New ToolStripMenuItem("Link Parameter")

        ' The popup menu is shared by the tree and the list; the mouse-down handlers enable only
        ' the entries that fit what was clicked.
        Me.MenuDelete.Image = FormMain.MainForm.ImageList16.Images(28)
        Me.PopupMenu.Items.Add(Me.MenuAdd)
        Me.PopupMenu.Items.Add(New ToolStripSeparator)
        Me.PopupMenu.Items.Add(Me.MenuDelete)
        Me.PopupMenu.Items.Add(New ToolStripSeparator)
        Me.PopupMenu.Items.Add(Me.MenuLink)

        Dim MyParameter As QueryParameter
        ' Without a dashboard the menus exist but the tree and list stay empty.
        If mvarDashBoard Is Nothing Then Exit Sub
        Me.PanelTop.PanelText = mvarDashBoard.ItemName

        'Abbiamo un unico Elenco di DashBoard, inizialmente ridotto a un solo elemento (la Dashboard Attiva):
        Me.AddSourceQueryDashBoard()

        'Abbiamo anche l'Elenco dei Parametri Selezionati, (che dipende dalla Dashboard), da Inserire come Figli dei Nodi Parametro
        If mvarDashBoard.LinkedParameters Is Nothing Then Exit Sub

        ' Each existing linked parameter goes through AddToSourceList, so it appears as a clone,
        ' and duplicates by name, panel and group collapse into one item.
        For Each obj As Object In mvarDashBoard.LinkedParameters
            If obj.GetType() Is GetType(QueryParameter) Then
                'Lo Aggiungo alla Lista Sorgente:
                MyParameter = DirectCast(obj, QueryParameter)
                Me.AddToSourceList(MyParameter)
            End If
        Next

    End Sub

#End Region

#Region "Bottom Panel Buttons"

    ''' <summary>
    ''' Collects the Tag of every list item and passes them to the dashboard as its new linked
    ''' parameters, then records OK and hides the dialog.
    ''' </summary>
    Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        Dim MyListSave As New ArrayList
        If Me.ListViewSource.Items.Count > 0 Then
            For Each ListItem As ListViewItem In Me.ListViewSource.Items
                If Not ListItem.Tag Is Nothing Then
                    MyListSave.Add(ListItem.Tag)
                End If
            Next
        End If
        ' The list is passed even when empty; the list items' Tags are the clones built by
        ' AddToSourceList, whose LinkedParameters were rebuilt on each drop.
        Me.QueryDashBoard.AddLinkedParameters(MyListSave)
        mvarDialogOk = True
        ' Hidden rather than closed, so the instance and its DialogOk stay readable afterwards.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Leaves the dashboard unchanged; only DialogOk is reset before hiding.
    ''' </summary>
    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        mvarDialogOk = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Any failure while opening help is swallowed.
    ''' </summary>
    Private Sub ButtonHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Try
            GarroTix.Connectors.MSOlap80.Constants.HtmlHelp.HTMLHelp.ShowHelpTopic(Me.Handle, 40001, FormMain.MainForm.SelectedLanguage)
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "TreeView Events"

    ''' <summary>
    ''' Resets all popup entries, then enables Add for a parameter node (it has child nodes) or
    ''' Delete for a link leaf (it has none). Link stays disabled for tree clicks.
    ''' </summary>
    Private Sub TreeViewSource_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewSource.MouseDown
        mvarSelectedNode = Nothing
        Me.MenuDelete.Enabled = False
        Me.MenuAdd.Enabled = False
        Me.MenuDelete.Tag = Nothing
        Me.MenuAdd.Tag = Nothing

        Me.MenuLink.Enabled = False
        Me.MenuLink.Tag = Nothing

        Dim MyNode As TreeNode
        ' A miss or an untagged node leaves mvarSelectedNode Nothing, so the later double-click,
        ' mouse-up and menu handlers do nothing.
        MyNode = Me.NodeHitTest(e.X, e.Y, Me.TreeViewSource)

        If MyNode Is Nothing Then Exit Sub
        If MyNode.Tag Is Nothing Then Exit Sub

        Me.TreeViewSource.SelectedNode = MyNode
        mvarSelectedNode = MyNode

        ' Groups, panels and folders are selected but enable no menu entry.
        If Not mvarSelectedNode.Tag.GetType() Is GetType(QueryParameter) Then Exit Sub
        ' Child count separates parameter nodes, which carry a Linked Parameters folder, from link
        ' leaves created by drops or AddLinkedParameters.
        If mvarSelectedNode.GetNodeCount(False) > 0 Then
            Me.MenuAdd.Enabled = True
            Me.MenuAdd.Tag = mvarSelectedNode
        Else
            Me.MenuDelete.Enabled = True
            Me.MenuDelete.Tag = mvarSelectedNode
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking a parameter node (one with children) adds it to the selected list, the same
    ''' as the Add menu entry.
    ''' </summary>
    Private Sub TreeViewSource_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewSource.DoubleClick
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub
        If Not mvarSelectedNode.Tag.GetType() Is GetType(QueryParameter) Then Exit Sub

        'Se non ha Parametri Figli, lo Aggiungo Alla Lista Destinazione:
        If mvarSelectedNode.GetNodeCount(False) > 0 Then
            Dim MyParam As QueryParameter = DirectCast(mvarSelectedNode.Tag, QueryParameter)
            Me.AddToSourceList(MyParam)
        End If
    End Sub

    ''' <summary>
    ''' Shows the popup only after a right-click on a parameter node that mouse-down recorded; the
    ''' point is converted from tree to screen coordinates.
    ''' </summary>
    Private Sub TreeViewSource_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewSource.MouseUp
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub
        If Not mvarSelectedNode.Tag.GetType() Is GetType(QueryParameter) Then Exit Sub

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            Dim pt As New Point(e.X, e.Y)
            Me.PopupMenu.Show(Me.TreeViewSource.PointToScreen(pt))
        End If
    End Sub

    ''' <summary>
    ''' Accepts a drop only on a parameter node that has child nodes, and only when the dragged data
    ''' has a single format named after the QueryParameter type. That format string is saved for
    ''' DragDrop.
    ''' </summary>
    Private Sub OnTreeViewDestinationDragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeViewSource.DragOver
        ' Reset first, so a drag over an invalid spot leaves no stale target or format for
        ' DragDrop.
        Dim MyFormats As String() = e.Data.GetFormats()
        Dim MyFormat As String = ""
        mvarFormatString = ""
        mvarSelectedDestinationNode = Nothing

        ' Effect defaults to None, so every early exit below refuses the drop.
        e.Effect = DragDropEffects.None

        ' Drag coordinates are in screen space and must be converted before hit-testing.
        Dim Position As Point = Me.TreeViewSource.PointToClient(New Point(e.X, e.Y))
        Dim NewDestinationNode As TreeNode = Me.NodeHitTest(Position.X, Position.Y, Me.TreeViewSource)

        If Not NewDestinationNode Is Nothing Then
            If Not NewDestinationNode.Tag Is Nothing Then
                If NewDestinationNode.Tag.GetType() Is GetType(QueryParameter) Then
                    ' The node is recorded even if the drop is then refused; DragDrop only fires
                    ' when Effect is not None.
                    mvarSelectedDestinationNode = NewDestinationNode
                    'Non deve avere già una Nuova Istanza di Parametro pendente:                    
                    If mvarSelectedDestinationNode.GetNodeCount(False) = 0 Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    Else
                        ' Data with more than one format is refused; with exactly one, the loop
                        ' just copies that single name.
                        If MyFormats Is Nothing = False Then
                            If MyFormats.Length > 1 Then Exit Sub
                            For i As Integer = MyFormats.GetLowerBound(0) To MyFormats.GetUpperBound(0)
                                MyFormat &= MyFormats(i)
                            Next
                            ' Saved so DragDrop can read the data under the same format; ItemDrag
                            ' stores it under the type, whose full name is this string.
                            mvarFormatString = MyFormat

                            If MyFormat = "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter" Then
                                e.Effect = DragDropEffects.Copy
                            Else
                                e.Effect = DragDropEffects.None
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Relies on the target and format recorded by the last DragOver.
    ''' </summary>
    Private Sub OnTreeViewDestinationDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeViewSource.DragDrop
        Me.DropItemOnTreeView(e.Data.GetData(mvarFormatString))
    End Sub

    ''' <summary>
    ''' Drop handler form: uses the target saved by DragOver, shows the dropped parameter as the
    ''' target's only link, then rebuilds the dropped parameter's link list.
    ''' </summary>
    Private Sub DropItemOnTreeView(ByRef MyDataObject As Object)
        If MyDataObject Is Nothing Then Exit Sub
        If mvarSelectedDestinationNode Is Nothing Then Exit Sub
        If mvarSelectedDestinationNode.Tag Is Nothing Then Exit Sub
        If Not mvarSelectedDestinationNode.Tag.GetType() Is GetType(QueryParameter) Then Exit Sub
        If Not MyDataObject.GetType() Is GetType(QueryParameter) Then Exit Sub

        Dim MyParameter As QueryParameter = DirectCast(MyDataObject, QueryParameter)

        ' Clearing replaces any links shown under the target, so after a drop the target shows one
        ' Linked Parameters folder with a single leaf.
        mvarSelectedDestinationNode.Nodes.Clear()

        ' The folder is tagged with the target's link collection, the same as in
        ' AddQueryParameters.
        Dim NodeParent As New TreeNode("Linked Parameters", 0, 0)
        NodeParent.Tag = DirectCast(mvarSelectedDestinationNode.Tag, QueryParameter).LinkedParameters
        mvarSelectedDestinationNode.Nodes.Add(NodeParent)

        ' The leaf's text is the dropped FriendlyName, e.g. "Year(Sales.Main)";
        ' RebuildLinkedParameter and DeleteLinkedParameter find it by this text.
        Dim MyTempNode As New TreeNode(MyParameter.FriendlyName)
        MyTempNode.ImageIndex = 103
        MyTempNode.SelectedImageIndex = 103
        MyTempNode.Tag = MyParameter
        NodeParent.Nodes.Add(MyTempNode)

        ' EnsureVisible expands and scrolls the tree so the new link can be seen.
        MyTempNode.EnsureVisible()

        'Rimuovere dall'Elenco dei Parametri Linkati da quelli già presenti nel relativo PES
        If MyParameter.LinkedParameters.Count > 0 Then MyParameter.LinkedParameters.Clear()

        ' The full-tree rebuild adds this target and every other target that already shows the
        ' same label.
        Me.RebuildLinkedParameter(MyParameter, Nothing)
    End Sub

    ''' <summary>
    ''' Same steps as the drop overload, but with an explicit destination; OnLinkParameter uses it
    ''' with the node stored in a Link Parameter menu item.
    ''' </summary>
    Private Sub DropItemOnTreeView(ByVal MyDataObject As Object, ByVal MyDestinationNode As TreeNode)

        If MyDataObject Is Nothing Then Exit Sub
        If MyDestinationNode Is Nothing Then Exit Sub
        If MyDestinationNode.Tag Is Nothing Then Exit Sub
        If Not MyDestinationNode.Tag.GetType() Is GetType(QueryParameter) Then Exit Sub
        If Not MyDataObject.GetType() Is GetType(QueryParameter) Then Exit Sub

        Dim MyParameter As QueryParameter = DirectCast(MyDataObject, QueryParameter)

        MyDestinationNode.Nodes.Clear()

        Dim NodeParent As New TreeNode("Linked Parameters", 0, 0)
        NodeParent.Tag = DirectCast(MyDestinationNode.Tag, QueryParameter).LinkedParameters
        MyDestinationNode.Nodes.Add(NodeParent)

        Dim MyTempNode As New TreeNode(MyParameter.FriendlyName)
        MyTempNode.ImageIndex = 103
        MyTempNode.SelectedImageIndex = 103
        MyTempNode.Tag = MyParameter
        NodeParent.Nodes.Add(MyTempNode)

        MyTempNode.EnsureVisible()

        'Rimuovere dall'Elenco dei Parametri Linkati da quelli già presenti nel relativo PES
        If MyParameter.LinkedParameters.Count > 0 Then MyParameter.LinkedParameters.Clear()

        Me.RebuildLinkedParameter(MyParameter, Nothing)
    End Sub

#End Region

#Region "ListView Events"

    ''' <summary>
    ''' Starts a copy drag from the list, for left-button drags of items tagged with a
    ''' QueryParameter.
    ''' </summary>
    Private Sub OnListViewSourceItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ListViewSource.ItemDrag
        ' Right-button drags are ignored, leaving right-click for the popup menu.
        If Not e.Button = Windows.Forms.MouseButtons.Left Then Exit Sub
        If Not e.Item.GetType() Is GetType(ListViewItem) Then Exit Sub
        Dim MyItem As ListViewItem = DirectCast(e.Item, ListViewItem)
        If MyItem.Tag Is Nothing Then Exit Sub
        If Not MyItem.Tag.GetType() Is GetType(QueryParameter) Then Exit Sub

        Dim dataObject As New DataObject()
        Dim dragEffects As DragDropEffects = DragDropEffects.Copy  'copy data object to target
        ' Data is stored under the parameter's type, which DragOver checks for by that type's full
        ' name.
        dataObject.SetData(MyItem.Tag.GetType(), MyItem.Tag)
        Me.ListViewSource.DoDragDrop(dataObject, dragEffects)
    End Sub

    ''' <summary>
    ''' Resets the popup and, when the click hits a parameter item, enables Delete and Link with
    ''' their Tags set to that item. MenuDelete's Tag type later tells the delete handler which
    ''' control the click came from.
    ''' </summary>
    Private Sub OnListViewSourceMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewSource.MouseDown
        mvarSelectedListItem = Nothing
        Me.MenuAdd.Enabled = False
        Me.MenuDelete.Enabled = False

        Me.MenuLink.Enabled = False

        Me.MenuDelete.Tag = Nothing
        Me.MenuLink.Tag = Nothing

        If Me.ListViewSource.Items Is Nothing Then Exit Sub
        If Me.ListViewSource.Items.Count <= 0 Then Exit Sub

        ' Clicks outside any item's bounds leave mvarSelectedListItem Nothing, so the mouse-up
        ' handler shows no menu.
        Dim MyItem As ListViewItem = Me.NodeHitTest(e.X, e.Y, Me.ListViewSource)
        If MyItem Is Nothing Then Exit Sub
        If MyItem.Tag Is Nothing Then Exit Sub

        ' Recorded before the type check, so an item with a non-parameter Tag is still remembered
        ' while Delete and Link stay disabled.
        mvarSelectedListItem = MyItem
        If Not mvarSelectedListItem.Tag.GetType() Is GetType(QueryParameter) Then Exit Sub

        'Abilito il MenuCommand per la cancellazione e per il LinkToMenu:
        Me.MenuDelete.Enabled = True
        Me.MenuLink.Enabled = True
        Me.MenuDelete.Tag = mvarSelectedListItem
        Me.MenuLink.Tag = mvarSelectedListItem
    End Sub

    ''' <summary>
    ''' Shows the shared popup after a right-click on a parameter item, at the cursor in screen
    ''' coordinates.
    ''' </summary>
    Private Sub OnListViewSourceMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewSource.MouseUp
        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        If Not mvarSelectedListItem.Tag.GetType() Is GetType(QueryParameter) Then Exit Sub

        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            Dim pt As New Point(e.X, e.Y)
            Me.PopupMenu.Show(Me.ListViewSource.PointToScreen(pt))
        End If
    End Sub

#End Region

#Region "Popup MenuCommands"

    ''' <summary>
    ''' Adds the clicked parameter node to the selected list; mouse-down enables this entry only for
    ''' parameter nodes with child nodes.
    ''' </summary>
    Private Sub MenuAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAdd.Click
        If mvarSelectedNode Is Nothing Then Exit Sub
        If mvarSelectedNode.Tag Is Nothing Then Exit Sub
        If Not mvarSelectedNode.Tag.GetType() Is GetType(QueryParameter) Then Exit Sub

        'Se non ha Parametri Figli, lo Aggiungo Alla Lista Destinazione:
        If mvarSelectedNode.GetNodeCount(False) > 0 Then
            Dim MyParam As QueryParameter = DirectCast(mvarSelectedNode.Tag, QueryParameter)
            Me.AddToSourceList(MyParam)
        End If
    End Sub

    ''' <summary>
    ''' Deletes either a link leaf from the tree or an item from the list, depending on whether
    ''' MenuDelete's Tag is a TreeNode or a ListViewItem.
    ''' </summary>
    Private Sub MenuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDelete.Click
        If Me.MenuDelete.Tag Is Nothing Then Exit Sub

        ' Tree branch: find the list item with the same label as the leaf, remove the leaf, then
        ' recompute that list parameter's links from the remaining tree.
        If Me.MenuDelete.Tag.GetType() Is GetType(TreeNode) Then
            If mvarSelectedNode Is Nothing Then Exit Sub
            If mvarSelectedNode.Tag Is Nothing Then Exit Sub
            If Not mvarSelectedNode.Tag.GetType() Is GetType(QueryParameter) Then Exit Sub

            Dim removedParam As QueryParameter = Nothing

            ' The loop has no Exit For, so if several items share the leaf's text, the last one
            ' found is used; the match is case-sensitive.
            If Me.ListViewSource.Items.Count > 0 Then
                For Each item As ListViewItem In Me.ListViewSource.Items
                    If Not item.Tag Is Nothing Then
                        If item.Tag.GetType() Is GetType(QueryParameter) Then
                            If mvarSelectedNode.Text.Equals(item.Text) Then
                                'Lo Tolgo dall'Albero:
                                removedParam = DirectCast(item.Tag, QueryParameter)
                            End If
                        End If
                    End If
                Next
            End If

            ' A leaf with no matching list item is not removed.
            If removedParam Is Nothing Then Exit Sub
            mvarSelectedNode.Remove()

            'Lo Rimuovo dalla Lista dei Linked:
            'Rimuovere dall'Elenco dei Parametri Linkati da quelli già presenti nel relativo PES
            If removedParam.LinkedParameters.Count > 0 Then removedParam.LinkedParameters.Clear()

            ' After the leaf is gone, the rebuild drops this target from the parameter's links and
            ' keeps the others the tree still shows.
            Me.RebuildLinkedParameter(removedParam, Nothing)

        ElseIf Me.MenuDelete.Tag.GetType() Is GetType(ListViewItem) Then
            'Devo essere certo di non rimuovere correttamente il Parametro, 
            'anche perché può ricomparire la Cancellazione Massiva qualora venisse rimesso in Lista o più semplicemente ALLINEANDO MENUITEMS (NON PARAMETRI!), alla Lista Sorgente.
            If Me.ListViewSource.Items.Count <= 0 Then Exit Sub
            ' List branch: the item is removed, then every link leaf showing its label is taken
            ' out of the tree.
            If mvarSelectedListItem Is Nothing Then Exit Sub
            Dim ParamName As String = String.Empty
            ParamName = DirectCast(Me.MenuDelete.Tag, ListViewItem).Text
            ' The removed item is mvarSelectedListItem, while the name comes from MenuDelete's
            ' Tag; both are set to the same item by the same mouse-down.
            Me.ListViewSource.Items.Remove(mvarSelectedListItem)

            If ParamName.Equals(String.Empty) Then Exit Sub
            ' An empty label skips the tree cleanup.
            Me.DeleteLinkedParameter(ParamName)
        End If

    End Sub

    ''' <summary>
    ''' Click handler of the parameter entries built in AddQueryParameters: links the list item
    ''' picked by the last list mouse-down to the parameter node stored in the entry's Tag.
    ''' </summary>
    Private Sub OnLinkParameter(ByVal sender As Object, ByVal e As System.EventArgs)
        'Naviga verso la fine ad aggiornare i Parametri Vincolanti, con quello selezionato, NON RITORNANDO
        If sender Is Nothing Then Exit Sub
        If Not sender.GetType() Is GetType(ToolStripMenuItem) Then Exit Sub
        Dim MyMenu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        If MyMenu Is Nothing Then Exit Sub
        If MyMenu.Tag Is Nothing Then Exit Sub
        If Not MyMenu.Tag.GetType() Is GetType(TreeNode) Then Exit Sub

        ' With no parameter item picked in the list there is nothing to link, so the click is
        ' ignored.
        If mvarSelectedListItem Is Nothing Then Exit Sub
        If mvarSelectedListItem.Tag Is Nothing Then Exit Sub
        If Not mvarSelectedListItem.Tag.GetType() Is GetType(QueryParameter) Then Exit Sub

        ' Takes the same path as a drag-and-drop, but with the menu's node as the destination
        ' instead of the DragOver target.
        Me.DropItemOnTreeView(mvarSelectedListItem.Tag, DirectCast(MyMenu.Tag, TreeNode))
    End Sub

#End Region

#Region "KeyBars Management"
    ''' <summary>
    ''' Keyboard shortcuts, reached through KeyPreview: Enter accepts only when OK is enabled,
    ''' Escape cancels, F1 opens help.
    ''' </summary>
    Private Sub DialogPopupCreateFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Without this check, Enter could save an empty list even though the OK button is
                ' disabled.
                If Not ButtonOk.Enabled Then Exit Sub
                Me.ButtonOk_Click(Nothing, EventArgs.Empty)
            Case Keys.Escape
                Me.ButtonCancel_Click(Nothing, EventArgs.Empty)
            Case Keys.F1
                Me.ButtonHelp_Click(Nothing, EventArgs.Empty)
        End Select
    End Sub
#End Region

End Class
End Namespace
