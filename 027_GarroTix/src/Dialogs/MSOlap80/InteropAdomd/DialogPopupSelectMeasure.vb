' Provides a popup dialog that lets the user pick a measure from a cube shown as a tree, where
' each node's Tag holds the object it stands for (a Dimension, CPMeasureGroup,
' MeasureDisplayFolder, Measure, QueryMeasure or ListViewItem). A caller constructs the dialog
' with a QueryTableResult or a Cube, fills the tree with one of the InitialiseControlState
' methods, shows the dialog, and after it hides reads Measure and the base class's dialog-ok flag.
' A mouse-down on a node's label records the selected node and enables OK depending on the Tag's
' type. The OK handler copies that Tag into the result. Enter and Escape reach the OK and Cancel
' handlers through KeyPreview.
Imports System.ComponentModel
Imports GarroTix.Controls.ControlBase

Imports GarroTix.Common
Imports GarroTix.Forms.FormBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogPopupSelectMeasure
    Inherits DialogPopupBaseNoTab

#Region "Member Variables"

    ''' <summary>
    ''' Its SelectedCube seeds the cube and its QueryMeasures are listed in the tree; whether it is
    ''' Nothing also decides if OK accepts nodes that are not measures.
    ''' </summary>
    Private mvarQueryTableResult As QueryTableResult
    Private mvarCube As Cube
    ''' <summary>
    ''' The dialog's result: the accepted node's Tag, so it may be a Measure, a QueryMeasure or,
    ''' when QueryTableResult is Nothing, any tagged object such as a ListViewItem; Cancel resets it
    ''' to Nothing.
    ''' </summary>
    Private mvarMeasure As Object

    ''' <summary>
    ''' Set only by a mouse-down that lands on a node label with a Tag; the OK handler reads it.
    ''' </summary>
    Private mvarSelectedNode As TreeNode

    ''' <summary>
    ''' Bound to the tree view's window; its text is changed on mouse move to the hovered measure's
    ''' tooltip.
    ''' </summary>
    Private mvarMembersTooltip As Common.Tooltips

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Parameterless form; QueryTableResult and the cube stay Nothing until set through the
    ''' property or the Cube overload, and colours are applied at the end.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()

        Me.mvarQueryTableResult = Nothing
        Me.mvarCube = Nothing
        Me.mvarMeasure = Nothing

        Me.mvarSelectedNode = Nothing

        ' Reading Handle makes the tree view create its window handle so the tooltip can attach to
        ' it; the handle is narrowed with ToInt32.
        Me.mvarMembersTooltip = New Common.Tooltips(Me.TreeViewControl.Handle.ToInt32, "", False)

        ' Lets the form's KeyDown handler see Enter and Escape before the focused tree view does.
        Me.KeyPreview = True

        ' If a localized resource fails to load, the exception is swallowed and the designer text
        ' is kept.
        Try
            Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.ELEMENT_MEASURE
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
        Catch ex As Exception
        End Try

        Me.InitColors()
    End Sub

    ''' <summary>
    ''' Chooses a visual style by matching the exact type of the current ToolStripManager renderer;
    ''' a renderer subclassed from one of these types falls through to the Else branch.
    ''' </summary>
    Public Sub InitColors()
        Try
            Select Case True
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                    ' The Dark and Light renderers also repaint the top and bottom panels in a
                    ' flat gray so the header matches the theme.
                    Me.PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                    Me.PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
                    Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue

                    Me.PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                    Me.PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                    Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Windows7

                    Me.BackColor = Color.White
                Case ToolStripManager.Renderer.GetType Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2010Blue
                Case Else
                    Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Windows7
            End Select

            ' Runs after every branch, so the form background ends up white whatever renderer
            ' matched; only the panels keep the themed colours.
            Me.BackColor = Color.White
        Catch ex As Exception
            ' A failure while reading the renderer still leaves the form white.
            Me.BackColor = Color.White
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the parameterless constructor, this one does not call InitColors, so the designer's
    ''' visual style is kept.
    ''' </summary>
    Public Sub New(ByRef MyQueryTableResult As QueryTableResult)
        Me.InitializeComponent()

        Me.mvarQueryTableResult = MyQueryTableResult

        Try
            ' The cube comes from the result's SelectedCube; if that access throws, the exception
            ' is swallowed and the cube stays Nothing, so InitialiseControlState later adds
            ' nothing.
            If Not MyQueryTableResult Is Nothing Then
                Me.mvarCube = MyQueryTableResult.SelectedCube
            End If
        Catch ex As Exception
        End Try

        Me.mvarMeasure = Nothing
        Me.mvarSelectedNode = Nothing

        Me.mvarMembersTooltip = New Common.Tooltips(Me.TreeViewControl.Handle.ToInt32, "", False)

        Me.KeyPreview = True

        Try
            Me.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.ELEMENT_MEASURE
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Chains to the parameterless constructor for setup and colours, so QueryTableResult stays
    ''' Nothing; with that, OK accepts any tagged node unless the property is set afterwards.
    ''' </summary>
    Public Sub New(ByRef MyCube As Cube)
        Me.New()

        Me.mvarCube = MyCube

        If Not Me.mvarCube Is Nothing Then
        End If
    End Sub

#End Region

#Region "Membership Initialisation And Public Member Getters"

    ''' <summary>
    ''' Adds a root node for the cube's first dimension flagged as a measure dimension and returns
    ''' without touching the tree when the cube or its dimension list is missing or empty. With
    ''' MyShowTableMeasuresOnly the root gets only the QueryTableResult's measures and is expanded.
    ''' Otherwise the cube's measure groups come first and the query measures are appended after
    ''' them. Image indices: 10 for the dimension root and 30 for query measures.
    ''' </summary>
    Public Sub InitialiseControlState(Optional ByVal MyShowTableMeasuresOnly As Boolean = False)
        If Me.mvarCube Is Nothing OrElse Me.mvarCube.Dimensions Is Nothing OrElse Me.mvarCube.Dimensions.Count <= 0 Then
            Exit Sub
        End If

        ' The root-level nodes are sorted; the custom sorter set below then reorders them.
        Me.TreeViewControl.Sorted = True
        Me.TreeViewControl.ImageList = Me.ImageList16Olap

        Me.TreeViewControl.BeginUpdate()

        Dim cpDimension As Dimension
        Dim cpNode As TreeNode
        Dim cpMeasure As QueryMeasure
        Dim cpMeasureNode As TreeNode
        Dim cpMeasure1 As QueryMeasure
        Dim cpMeasureNode1 As TreeNode

        For Each cpDimension In Me.mvarCube.Dimensions
            If cpDimension.IsMeasureDimension Then
                ' The Dimension is kept in Tag because AddMeasureGroups casts the parent's Tag
                ' back to Dimension.
                cpNode = New TreeNode(cpDimension.Name, 10, 10)
                cpNode.Tag = cpDimension

                If MyShowTableMeasuresOnly Then
                    If (Not Me.QueryTableResult Is Nothing) AndAlso (Not Me.QueryTableResult.QueryMeasures Is Nothing) AndAlso (Me.QueryTableResult.QueryMeasures.Count > 0) Then
                        For Each cpMeasure In Me.QueryTableResult.QueryMeasures
                            cpMeasureNode = New TreeNode(cpMeasure.MeasureCaption, 30, 30)
                            cpMeasureNode.Tag = cpMeasure

                            cpNode.Nodes.Add(cpMeasureNode)
                        Next
                    End If

                    cpNode.Expand()
                Else
                    Me.AddMeasureGroups(cpNode)

                    If (Not Me.QueryTableResult Is Nothing) AndAlso (Not Me.QueryTableResult.QueryMeasures Is Nothing) AndAlso (Me.QueryTableResult.QueryMeasures.Count > 0) Then
                        For Each cpMeasure1 In Me.QueryTableResult.QueryMeasures
                            cpMeasureNode1 = New TreeNode(cpMeasure1.MeasureCaption, 30, 30)
                            cpMeasureNode1.Tag = cpMeasure1

                            cpNode.Nodes.Add(cpMeasureNode1)
                        Next
                    End If
                End If

                Me.TreeViewControl.Nodes.Add(cpNode)
                ' Only the first measure dimension is shown; any later ones are skipped.
                Exit For
            End If
        Next

        ' The explicit Sort applies the custom comparer to the nodes already added inside the
        ' BeginUpdate/EndUpdate block.
        Me.TreeViewControl.TreeViewNodeSorter = New TreeViewNodeSorter()

        Me.TreeViewControl.Sort()

        Me.TreeViewControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' Builds the full measure tree through InitialiseControlState and then adds a root node for
    ''' each list view item whose hierarchy has the same UniqueName as the selected item's
    ''' hierarchy. These nodes carry the ListViewItem itself as Tag, so OK can return them only when
    ''' QueryTableResult is Nothing.
    ''' </summary>
    Public Sub InitialiseControlStateListView(ByRef lv As ListView)
        Me.TreeViewControl.Sorted = False
        Me.TreeViewControl.ImageList = Me.ImageList16Olap

        Me.TreeViewControl.BeginUpdate()

        Dim cpHierarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy
        If lv.SelectedItems.Count > 0 Then
            ' The first selected item's Tag is taken as the IHierarchy that the other items are
            ' compared with.
            cpHierarchy = CType(lv.SelectedItems(0).Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy)
        End If

        ' Called with the default argument, so the measure root is filled with measure groups plus
        ' any query measures.
        Me.InitialiseControlState()

        Dim cpListViewItem As ListViewItem
        Dim cpNode As TreeNode

        For Each cpListViewItem In lv.Items
            If Not cpListViewItem.Tag Is Nothing Then
                If CType(cpListViewItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy).Heirarchy.UniqueName = cpHierarchy.Heirarchy.UniqueName Then
                    cpNode = New TreeNode(cpListViewItem.Text, 30, 30)
                    cpNode.Tag = cpListViewItem
                    Me.TreeViewControl.Nodes.Add(cpNode)
                End If
            End If
        Next

        Me.TreeViewControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' Lists every list view item that has a Tag as a flat root node with image 9, without loading
    ''' any measures, and blanks the header text. Each node's Tag is the ListViewItem, so OK accepts
    ''' a pick only when QueryTableResult is Nothing.
    ''' </summary>
    Public Sub InitialiseControlStateListViewTimeHierarchies(ByRef lv As ListView)
        Me.TreeViewControl.Sorted = False
        Me.TreeViewControl.ImageList = Me.ImageList16Olap

        Me.TreeViewControl.BeginUpdate()

        Me.PanelTop.PanelText = ""

        Dim cpHierarchy As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.IHierarchy
        Dim cpListViewItem As ListViewItem
        Dim cpNode As TreeNode

        For Each cpListViewItem In lv.Items
            If Not cpListViewItem.Tag Is Nothing Then
                cpNode = New TreeNode(cpListViewItem.Text, 9, 9)
                cpNode.Tag = cpListViewItem
                Me.TreeViewControl.Nodes.Add(cpNode)
            End If
        Next

        Me.TreeViewControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' Walks the levels of the measure dimension's first hierarchy and adds, for each level, its
    ''' default measure groups (image 29) and then its user measure groups (image 62) under
    ''' ParentNode. Each group node is filled by AddMeasures, and on a Bsp server also by
    ''' AddMeasureDisplayFolders. ParentNode's Tag must be a Dimension.
    ''' </summary>
    Private Sub AddMeasureGroups(ByVal ParentNode As TreeNode)
        Dim cpDimension As Dimension = CType(ParentNode.Tag, Dimension)

        If cpDimension.IsMeasureDimension = False Then
            Exit Sub
        End If

        Dim cpFirstLevelList As Levels = cpDimension.Heirarchies(0).Levels
        If Not cpFirstLevelList Is Nothing AndAlso cpFirstLevelList.Count > 0 Then
            Dim cpLevel As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
            Dim cpMeasureGroup As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup
            Dim cpMeasureNode As TreeNode

            For Each cpLevel In cpFirstLevelList
                Dim cpDefaultMeasureGroups As CPMeasureGroups = cpLevel.DefaultMeasureGroups
                If Not cpDefaultMeasureGroups Is Nothing AndAlso cpDefaultMeasureGroups.Count > 0 Then
                    For Each cpMeasureGroup In cpDefaultMeasureGroups
                        cpMeasureNode = New TreeNode(cpMeasureGroup.Name, 29, 29)
                        cpMeasureNode.Tag = cpMeasureGroup
                        ' A default group is added only when it has at least one measure, so empty
                        ' groups are not shown.
                        If (Not cpMeasureGroup Is Nothing) AndAlso (Not cpMeasureGroup.Measures Is Nothing) AndAlso (cpMeasureGroup.Measures.Count > 0) Then
                            ParentNode.Nodes.Add(cpMeasureNode)

                            ' On a Bsp server, folder nodes are added before the group's remaining
                            ' measures. AddMeasures then lists only measures without a display
                            ' folder, so no measure appears twice.
                            If (Me.mvarCube.ServerType = OlapServerType.Bsp) Then
                                ' BSP server
                                If (Not cpMeasureGroup.MeasureDisplayFolders Is Nothing) AndAlso (cpMeasureGroup.MeasureDisplayFolders.Count > 0) Then
                                    AddMeasureDisplayFolders(cpMeasureNode)
                                End If

                                AddMeasures(cpMeasureNode)
                            Else
                                ' Add measures without using any display folders.
                                AddMeasures(cpMeasureNode)
                            End If

                        End If
                    Next
                End If

                ' User measure groups are added even when they have no measures, and they get no
                ' display-folder handling.
                Dim cpUserMeasureGroups As CPMeasureGroups = cpLevel.UserMeasureGroups
                If Not cpUserMeasureGroups Is Nothing AndAlso cpUserMeasureGroups.Count > 0 Then
                    For Each cpMeasureGroup In cpUserMeasureGroups
                        cpMeasureNode = New TreeNode(cpMeasureGroup.Name, 62, 62)
                        cpMeasureNode.Tag = cpMeasureGroup
                        ParentNode.Nodes.Add(cpMeasureNode)

                        AddMeasures(cpMeasureNode)
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds one child node per display folder of the group in ParentNode's Tag and places each
    ''' measure under the folder whose name equals its DisplayFolder, using a case-sensitive string
    ''' comparison. A folder node is added even when no measure matches it. Measures with no
    ''' DisplayFolder are left to AddMeasures.
    ''' </summary>
    Private Sub AddMeasureDisplayFolders(ByVal ParentNode As TreeNode)

        Dim cpDefaultMeasureUniqueName As String = String.Empty

        If ParentNode.Tag Is Nothing Then Exit Sub

        ' The exact type must match; a subclass of CPMeasureGroup is rejected.
        If ParentNode.Tag.GetType IsNot GetType(CPMeasureGroup) Then
            Exit Sub
        End If

        Dim cpMeasureGroup As CPMeasureGroup = CType(ParentNode.Tag, CPMeasureGroup)

        If cpMeasureGroup.MeasureDisplayFolders Is Nothing Then Exit Sub
        If cpMeasureGroup.MeasureDisplayFolders.Count <= 0 Then Exit Sub

        ' When the cube has no default measure, the name stays empty and no node gets the Default
        ' suffix.
        If Not cpMeasureGroup.Cube Is Nothing Then
            If Not cpMeasureGroup.Cube.DefaultMeasure Is Nothing Then
                cpDefaultMeasureUniqueName = cpMeasureGroup.Cube.DefaultMeasure.UniqueName
            End If
        End If

        Dim cpMeasureDisplayFolder As MeasureDisplayFolder
        Dim cpMeasureNode As TreeNode
        For Each cpMeasureDisplayFolder In cpMeasureGroup.MeasureDisplayFolders
            cpMeasureNode = New TreeNode(cpMeasureDisplayFolder.Name, 0, 0)

            If Not cpMeasureGroup.Measures Is Nothing Then
                If cpMeasureGroup.Measures.Count > 0 Then

                    Dim cpMeasures As Measures = cpMeasureGroup.Measures
                    Dim cpDisplayFolderMeasureNode As TreeNode

                    Dim cpMeasure As Measure
                    For Each cpMeasure In cpMeasures
                        If Not cpMeasure.DisplayFolder Is Nothing Then
                            If cpMeasure.DisplayFolder.Equals(cpMeasureDisplayFolder.Name) Then
                                ' Image 30 is used for a measure with an empty MemberExpression,
                                ' and 31 otherwise.
                                If cpMeasure.MemberExpression = "" Then
                                    cpDisplayFolderMeasureNode = New TreeNode(cpMeasure.MemberCaption, 30, 30)
                                Else
                                    cpDisplayFolderMeasureNode = New TreeNode(cpMeasure.MemberCaption, 31, 31)
                                End If

                                If Not cpDefaultMeasureUniqueName = String.Empty Then
                                    If cpMeasure.UniqueName.Equals(cpDefaultMeasureUniqueName) Then
                                        ' For example, if the default measure's UniqueName equals
                                        ' this measure's and its caption is Sales, the node reads
                                        ' "Sales ( Default )". The Tag still holds the Measure, so
                                        ' the suffix never reaches the result.
                                        cpDisplayFolderMeasureNode.Text = cpDisplayFolderMeasureNode.Text + " ( Default )"
                                    End If
                                End If

                                cpDisplayFolderMeasureNode.Tag = cpMeasure

                                cpMeasureNode.Nodes.Add(cpDisplayFolderMeasureNode)
                            End If
                        End If
                    Next
                End If
            End If

            ' The Tag is set after the children are built; MouseDown does not enable OK for a
            ' MeasureDisplayFolder tag unless QueryTableResult is Nothing.
            cpMeasureNode.Tag = cpMeasureDisplayFolder

            ParentNode.Nodes.Add(cpMeasureNode)
        Next

    End Sub


    ''' <summary>
    ''' Adds the group's measures as children of ParentNode, using image 30 or 31 as in
    ''' AddMeasureDisplayFolders and marking the cube's default measure with the Default suffix. It
    ''' needs mvarCube to be set, because it reads the cube's ServerType.
    ''' </summary>
    Private Sub AddMeasures(ByVal ParentNode As TreeNode)


        Dim cpDefaultMeasureUniqueName As String = String.Empty

        If ParentNode.Tag Is Nothing Then Exit Sub

        If ParentNode.Tag.GetType IsNot GetType(CPMeasureGroup) Then
            Exit Sub
        End If

        Dim cpMeasureGroup As CPMeasureGroup = CType(ParentNode.Tag, CPMeasureGroup)

        If Not cpMeasureGroup.Cube Is Nothing Then
            If Not cpMeasureGroup.Cube.DefaultMeasure Is Nothing Then
                cpDefaultMeasureUniqueName = cpMeasureGroup.Cube.DefaultMeasure.UniqueName
            End If
        End If

        If Not cpMeasureGroup.Measures Is Nothing Then
            If cpMeasureGroup.Measures.Count > 0 Then

                Dim cpMeasures As Measures

                ' On a Bsp server, a group with display folders lists only
                ' MeasuresNoDisplayFolder, because the other measures were already placed under
                ' folder nodes. Every other case lists all the group's measures.
                If mvarCube.ServerType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Bsp Then
                    ' BSP server 
                    If Not cpMeasureGroup.MeasureDisplayFolders Is Nothing Then
                        If cpMeasureGroup.MeasureDisplayFolders.Count > 0 Then
                            cpMeasures = cpMeasureGroup.MeasuresNoDisplayFolder
                        Else
                            cpMeasures = cpMeasureGroup.Measures
                        End If
                    Else
                        cpMeasures = cpMeasureGroup.Measures
                    End If
                Else
                    cpMeasures = cpMeasureGroup.Measures
                End If

                Dim cpMeasure As Measure
                Dim cpCurrentMeasureLevelNode As TreeNode

                For Each cpMeasure In cpMeasures
                    If cpMeasure.MemberExpression = "" Then
                        cpCurrentMeasureLevelNode = New TreeNode(cpMeasure.MemberCaption, 30, 30)
                    Else
                        cpCurrentMeasureLevelNode = New TreeNode(cpMeasure.MemberCaption, 31, 31)
                    End If
                    If Not (cpDefaultMeasureUniqueName = String.Empty) Then
                        If cpMeasure.UniqueName.Equals(cpDefaultMeasureUniqueName) Then
                            cpCurrentMeasureLevelNode.Text = cpCurrentMeasureLevelNode.Text + " ( Default )"
                        End If
                    End If

                    cpCurrentMeasureLevelNode.Tag = cpMeasure

                    ParentNode.Nodes.Add(cpCurrentMeasureLevelNode)
                Next

            End If
        End If
    End Sub

    Public ReadOnly Property Cube() As Cube
        Get
            Return Me.mvarCube
        End Get
    End Property

    ''' <summary>
    ''' Typed Object because it may hold a Measure, a QueryMeasure or another node Tag; callers must
    ''' check the type.
    ''' </summary>
    Public ReadOnly Property Measure() As Object
        Get
            Return Me.mvarMeasure
        End Get
    End Property

    ''' <summary>
    ''' Can be set after construction, but it must be in place before InitialiseControlState for its
    ''' measures to be listed; it also changes which nodes OK accepts.
    ''' </summary>
    Public Property QueryTableResult() As QueryTableResult
        Get
            Return Me.mvarQueryTableResult
        End Get
        Set(ByVal Value As QueryTableResult)
            Me.mvarQueryTableResult = Value
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' GetNodeAt matches the whole row, including the space right of the label. The Bounds test
    ''' narrows this to the label rectangle, so a click on blank row space or indentation returns
    ''' Nothing.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As TreeNode
        Dim hitTest As TreeNode = Me.TreeViewControl.GetNodeAt(x, y)

        If Not hitTest Is Nothing Then
            ' Test if the mouse location is above visible text in the Node
            Dim mouseLocation As New Point()
            mouseLocation.X = x
            mouseLocation.Y = y

            If hitTest.Bounds.Contains(mouseLocation) Then
                Return hitTest
            End If
        End If

        Return Nothing
    End Function

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Clears the selection and disables OK first, so a click on blank space or an untagged node
    ''' leaves nothing selectable.
    ''' </summary>
    Private Sub TreeViewControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseDown
        Me.ButtonOk.Enabled = False
        Me.mvarSelectedNode = Nothing
        Me.TreeViewControl.SelectedNode = Nothing

        Dim cpFoundNode As TreeNode = Me.NodeHitTest(e.X, e.Y)

        Dim cpTag As Object
        If cpFoundNode Is Nothing Then
        ElseIf cpFoundNode.Tag Is Nothing Then
            Exit Sub
        Else
            cpTag = cpFoundNode.Tag

            Me.TreeViewControl.SelectedNode = cpFoundNode
            Me.mvarSelectedNode = cpFoundNode

            ' Only an exact Measure or QueryMeasure tag enables OK; group, folder and dimension
            ' nodes stay selected with OK disabled.
            Select Case True
                Case Me.mvarSelectedNode.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                    Me.ButtonOk.Enabled = True
                Case Me.mvarSelectedNode.Tag.GetType Is GetType(QueryMeasure)
                    Me.ButtonOk.Enabled = True
            End Select

            ' Without a query result, any tagged node enables OK, including dimension and group
            ' nodes.
            If Me.QueryTableResult Is Nothing Then
                Me.ButtonOk.Enabled = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Shows a tooltip only for nodes tagged with a Measure; other nodes, blank space, and a
    ''' ShortTooltip that throws all clear the text.
    ''' </summary>
    Private Sub TreeViewControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseMove
        Dim cpMember As Object
        Dim cpToolTipText As String = ""
        Dim cpFoundNode As TreeNode = Me.NodeHitTest(e.X, e.Y)
        If cpFoundNode Is Nothing Then
            Me.mvarMembersTooltip.ToolTipText = String.Empty
        ElseIf cpFoundNode.Tag Is Nothing Then
            Me.mvarMembersTooltip.ToolTipText = String.Empty
        Else
            cpMember = cpFoundNode.Tag

            Try
                Select Case True
                    Case cpMember.GetType Is GetType(Measure)
                        cpToolTipText = CType(cpMember, Measure).ShortTooltip
                End Select
            Catch ex As Exception
                cpToolTipText = String.Empty
            End Try

            ' Assigns only when the text changes, so the tooltip is not reset on every mouse move
            ' over the same node.
            If cpToolTipText <> Me.mvarMembersTooltip.ToolTipText Then
                Me.mvarMembersTooltip.ToolTipText = cpToolTipText
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hides rather than closes, so the caller can still read Measure, which is now Nothing, and
    ''' the false dialog-ok flag.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Me.mvarMeasure = Nothing
        Me.mvarDialogOk = False
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Enter reaches this handler whatever ButtonOk.Enabled says, so it checks the selection again.
    ''' Example: with a QueryTableResult set and a group node selected, Case Else exits and the
    ''' dialog stays open with the flag unchanged. With no QueryTableResult, the group's Tag becomes
    ''' the result. Any exception is swallowed before Hide, which also leaves the dialog open.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try
            If Me.mvarSelectedNode Is Nothing Then Exit Sub
            If Me.mvarSelectedNode.Tag Is Nothing Then Exit Sub

            Select Case True
                Case Me.mvarSelectedNode.Tag.GetType Is GetType(Measure)
                    Me.mvarMeasure = Me.mvarSelectedNode.Tag
                Case Me.mvarSelectedNode.Tag.GetType Is GetType(QueryMeasure)
                    Me.mvarMeasure = Me.mvarSelectedNode.Tag
                Case Else
                    If Me.QueryTableResult Is Nothing Then
                        Me.mvarMeasure = Me.mvarSelectedNode.Tag

                        ' A ListViewItem tag, as placed by the list-view initialisers, is returned
                        ' as the ListViewItem itself; the caller unwraps its Tag.
                        If Not Me.mvarMeasure Is Nothing AndAlso Me.mvarMeasure.GetType Is GetType(ListViewItem) Then
                            Dim cpListViewItem As ListViewItem = CType(Me.mvarMeasure, ListViewItem)
                            If Not cpListViewItem.Tag Is Nothing AndAlso cpListViewItem.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) Then
                                Dim cpMeasure As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = CType(cpListViewItem.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                            Else
                            End If
                        End If
                    Else
                        Exit Sub
                    End If
            End Select

            Me.mvarDialogOk = True

            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Works through KeyPreview and calls the handlers directly, so Enter bypasses the OK button's
    ''' enabled state and depends on the checks in OnButtonOkClick.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            OnButtonOkClick(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape Then
            OnButtonCancelClick(Nothing, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Not called by any constructor; the caller must call it to get button images and the form
    ''' icon, and a failed image lookup leaves the remaining buttons without images.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            Me.ButtonHelp.Image = Me.ImageList16.Images.Item(CType(CubePlayerImageList.SetVariableMemberExpressionHelp, Integer))
            Me.ButtonOk.Image = Me.ImageList16.Images.Item(CType(CubePlayerImageList.SetVariableMemberExpressionValid, Integer))
            Me.ButtonCancel.Image = Me.ImageList16.Images.Item(CType(CubePlayerImageList.SetVariableMemberExpressionInvalid, Integer))
            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
End Namespace
