' Lets the user pick members of the first level of a dimension or hierarchy from a tree view. When
' that level is a measure level, the user picks measures instead. The tree loads child members
' only when a node is first expanded, and very large member sets go through a separate warning
' dialog. A caller constructs the dialog, may pre-check members from an existing query through an
' InitailiseControlState overload, then shows it modally. That overload first expands the tree
' along each member's ancestor path. On OK the checked items become MdxCommand and
' WithMemberExpression, and DialogOk tells whether these are valid.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports QueryContext = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Dialogs.MSOlap80.InteropAdomd
''' <summary>
''' Dialogs/DialogPopupAdomd/DialogPopupAddRemoveMembers
''' </summary>
''' <remarks>
''' </remarks>
Public Class DialogPopupAddRemoveMembers
    Inherits C1.Win.C1Ribbon.C1RibbonForm
#Region " Constants "
    ''' <summary>
    ''' Caption of the placeholder child that gives a node with unloaded children its expand glyph.
    ''' BeforeExpand swaps it for real members. Every tree walk that finds exactly one child with
    ''' this caption treats that subtree as not loaded yet and skips it.
    ''' </summary>
    Private Const DUMMY_NODE_CAPTION As String = "_Dummy_node_"
#End Region
#Region " Private members "
    ''' <summary>
    ''' Level whose members, or measure groups when it is a measure level, fill the tree. It stays
    ''' Nothing when the constructor argument has no usable hierarchy or level, and most methods
    ''' then return early.
    ''' </summary>
    Private mvarLevel As Server.Level
    ''' <summary>
    ''' Built only by OnButtonOk from the unique names of checked items, pipe separated and later
    ''' rewritten to a ",|" form. Cancel leaves any earlier value in place.
    ''' </summary>
    Private mvarMdxCommand As String
    ''' <summary>
    ''' Latched to True by UpdatButtonStatus once a checked member node is found; that method is the
    ''' only one that reads or writes it.
    ''' </summary>
    Private mvarIsNodeChecked As Boolean
    ''' <summary>
    ''' Tooltip helper bound to the tree view's window handle; MouseMove changes its text as the
    ''' pointer crosses node labels.
    ''' </summary>
    Private mvarMembersTooltip As Common.Tooltips
    ''' <summary>
    ''' Pipe-terminated list of WITH expressions for checked local calculated members and measures,
    ''' filled by OnButtonOk.
    ''' </summary>
    Private mvarWithMemberExpression As String
    ''' <summary>
    ''' Re-entry guard for OnTreeviewAfterCheck, raised while the constructor builds the tree and
    ''' around each check copied between nodes of the same measure. Callers can also set it through
    ''' FirstPass.
    ''' </summary>
    Private mvarFirstPass As Boolean
    ''' <summary>
    ''' Measure whose check state OnTreeviewAfterCheck is copying. CheckAllMeasureNodes reads it, so
    ''' it must be set before that method runs.
    ''' </summary>
    Private mvarSelectedMeasure As Server.Measure
    ''' <summary>
    ''' True only after OK succeeded with at least one checked item; Cancel sets it back to False.
    ''' </summary>
    Private mvarDialogOk As Boolean
    ''' <summary>
    ''' Members handed to the parser-member overload of InitailiseControlState, returned unchanged
    ''' by MdxTableParserMembers.
    ''' </summary>
    Private mvarMdxTableParserMembers As QueryContext.QueryTableParserMembers
    Private mvarMdxTableParserMember As QueryContext.QueryTableParserMember
    ''' <summary>
    ''' Checked measures gathered by OnButtonOk, unique by name. It is then rebuilt to hold only
    ''' measures that carry a WITH expression, before those expressions are appended.
    ''' </summary>
    Private mvarInternalMeasures As InternalMeasures
#End Region
#Region " Construction/Destruction "
    ''' <summary>
    ''' Builds the tree from the first level of the dimension's first hierarchy. Each guard exits
    ''' before the tree is filled and also before KeyPreview and the colour scheme are applied. A
    ''' dimension without hierarchies or levels therefore yields an empty, uncoloured dialog whose
    ''' Enter, Escape and F1 keys are not previewed.
    ''' </summary>
    Public Sub New(ByRef MyDimension As Server.Dimension)
        MyBase.New()

        InitializeComponent()

        ' Created ahead of the guards, so MouseMove always has a tooltip object even when the
        ' constructor exits early.
        mvarMembersTooltip = New Common.Tooltips(Me.TreeViewControl.Handle.ToInt32(), "", False)
        If MyDimension.Heirarchies Is Nothing Then Exit Sub
        If MyDimension.Heirarchies.Count <= 0 Then Exit Sub
        If MyDimension.Heirarchies(0) Is Nothing Then Exit Sub
        If MyDimension.Heirarchies(0).Levels Is Nothing Then Exit Sub
        If MyDimension.Heirarchies(0).Levels.Count <= 0 Then Exit Sub

        mvarLevel = MyDimension.Heirarchies(0).Levels(0)
        ' Raised around the fill so that any AfterCheck raised while nodes are being added is
        ' ignored by OnTreeviewAfterCheck.
        mvarFirstPass = True
        Me.InitailiseControlState()
        mvarFirstPass = False
        ' Lets the form see Enter, Escape and F1 before the tree view does; OnMeKeyDown maps them
        ' to the three buttons.
        Me.KeyPreview = True

        Me.InitColors()
    End Sub
    ''' <summary>
    ''' Works like the dimension constructor, but starts from the given hierarchy's first level and
    ''' needs only a non-empty Levels collection.
    ''' </summary>
    Public Sub New(ByRef MyHeirarchy As Server.Heirarchy)
        MyBase.New()

        InitializeComponent()

        mvarMembersTooltip = New Common.Tooltips(Me.TreeViewControl.Handle.ToInt32(), "", False)
        If MyHeirarchy.Levels Is Nothing Then Exit Sub
        If MyHeirarchy.Levels.Count <= 0 Then Exit Sub
        ' TreeView.Sorted keeps sibling nodes in alphabetical order of their text, so for a
        ' measures hierarchy the groups and measures are listed by caption rather than in server
        ' order.
        If MyHeirarchy.IsMeasureHierarchy Then
            Me.TreeViewControl.Sorted = True
        End If
        mvarLevel = MyHeirarchy.Levels(0)
        mvarFirstPass = True
        Me.InitailiseControlState()
        mvarFirstPass = False
        Me.KeyPreview = True
        Me.InitColors()
    End Sub
    ''' <summary>
    ''' Matches the visual style to whichever ToolStripManager renderer the application installed,
    ''' comparing exact renderer types. An unknown renderer falls to the blue style.
    ''' </summary>
    Public Sub InitColors()
        Try
            Dim myStyle As Boolean = True
            ' myStyle is always True, so each comparison reduces to the type test on its right.
            If myStyle = (System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Black.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
            ElseIf myStyle = (System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Dark.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Black
                Me.PanelTop.BackColor = Color.FromArgb(142, 142, 142)
                Me.PanelTop.BackColor1 = Color.FromArgb(142, 142, 142)
                Me.PanelTop.BackColor2 = Color.FromArgb(142, 142, 142)
                Me.PanelBottom.BackColor = Color.FromArgb(142, 142, 142)
            ElseIf myStyle = (System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Light.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
                Me.PanelTop.BackColor = Color.FromArgb(232, 232, 232)
                Me.PanelTop.BackColor1 = Color.FromArgb(232, 232, 232)
                Me.PanelTop.BackColor2 = Color.FromArgb(232, 232, 232)
                Me.PanelTop.PanelForeColor = Color.FromArgb(52, 52, 52)
                Me.PanelBottom.BackColor = Color.FromArgb(232, 232, 232)
            ElseIf myStyle = (System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
                Me.BackColor = Color.White
            ElseIf myStyle = (System.Windows.Forms.ToolStripManager.Renderer.GetType() Is GetType(CubesPlayer.Office2007Renderer.Silver.Office2007Renderer)) Then
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Silver
            Else
                Me.VisualStyle = C1.Win.C1Ribbon.VisualStyle.Office2007Blue
            End If

            ' Runs after every branch and in the Catch, so the form background is white whatever
            ' renderer is active; only the panel colours and visual style vary.
            Me.BackColor = Color.White
        Catch ex As Exception
            Me.BackColor = Color.White
        End Try
    End Sub
#End Region
#Region " Control Initialization "
    ''' <summary>
    ''' Sets localized captions, then fills the root of the tree once from mvarLevel: measure groups
    ''' for a measure level, otherwise the level's members. The constructors call it while
    ''' mvarFirstPass is True.
    ''' </summary>
    Private Sub InitailiseControlState()
        Try
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_DEFINE_DIM_MEMBERS_CAPTION
            Me.PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_DEFINE_DIM_MEMBERS_TITLE
            Me.ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            Me.ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            Me.ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT
        Catch ex As Exception
        End Try

        ' A missing level leaves the captions set but the tree empty. The public overloads then
        ' exit at once because the tree has no nodes.
        If mvarLevel Is Nothing Then Return

        ' When the hierarchy's unique name differs from the dimension's, the title shows both
        ' names. For example, dimension Time with hierarchy Fiscal gives "Time.Fiscal", while a
        ' dimension whose names match shows only "Time".
        If mvarLevel.DimensionUniqueName <> mvarLevel.HierarchyUniqueName Then
            Me.PanelTop.PanelText = mvarLevel.Dimension.Name + "." + mvarLevel.Heirarchy.Name
        Else
            Me.PanelTop.PanelText = mvarLevel.Dimension.Name
        End If
        If mvarLevel.IsMeasureLevel Then
            Me.AddMeasureGroups(mvarLevel)
        Else
            'Add members to the selected control
            Dim MyAdomdMembers As Server.Members
            ' At 10000 or more members the warning dialog decides which members to load. If it is
            ' not accepted it returns Nothing, and the root of the tree stays empty.
            If mvarLevel.Cardinality >= 10000 Then
                MyAdomdMembers = SelectLevelMembers(mvarLevel)
            Else
                MyAdomdMembers = mvarLevel.AdomdMembers
            End If
            ' BeginUpdate and EndUpdate keep the tree from repainting after each added node.
            Me.TreeViewControl.BeginUpdate()
            If Not MyAdomdMembers Is Nothing AndAlso MyAdomdMembers.Count > 0 Then

                For Each MyMember As Server.Member In MyAdomdMembers
                    Dim MyNode As Windows.Forms.TreeNode
                    ' The image index depends only on whether the member has a member expression.
                    ' The same pair of indexes is used wherever member nodes are built in this
                    ' class.
                    If MyMember.MemberExpression = "" Then
                        MyNode = New Windows.Forms.TreeNode(MyMember.MemberCaption, 33, 33)
                    Else
                        MyNode = New Windows.Forms.TreeNode(MyMember.MemberCaption, 34, 34)
                    End If
                    MyNode.Tag = MyMember
                    Me.TreeViewControl.Nodes.Add(MyNode)
                    ' A member with children gets one placeholder child, so it shows an expand
                    ' glyph without loading anything until BeforeExpand.
                    If MyMember.MemberChildrenCardinality > 0 Then
                        Dim MyTempNode As New Windows.Forms.TreeNode(DUMMY_NODE_CAPTION)
                        MyNode.Nodes.Add(MyTempNode)
                    End If
                Next
            End If
            Me.TreeViewControl.EndUpdate()
        End If
    End Sub
    ''' <summary>
    ''' Lists default measure groups first and user groups after them. Each group node receives its
    ''' measures at once, so group nodes never carry a placeholder and never trigger lazy loading.
    ''' </summary>
    Private Sub AddMeasureGroups(ByRef MyLevel As Server.Level)
        Dim MyGroups As Server.CPMeasureGroups = MyLevel.DefaultMeasureGroups
        Dim MyMeasureGroup As CPMeasureGroup
        If Not MyGroups Is Nothing Then
            If MyGroups.Count > 0 Then
                For Each MyMeasureGroup In MyGroups
                    Dim MyNode As New Windows.Forms.TreeNode(MyMeasureGroup.Name, 29, 29)
                    MyNode.Tag = MyMeasureGroup
                    Me.TreeViewControl.Nodes.Add(MyNode)
                    'Add measures 
                    Me.AddMeasures(MyNode)
                Next
            End If
        End If

        MyGroups = MyLevel.UserMeasureGroups
        If Not MyGroups Is Nothing Then
            If MyGroups.Count > 0 Then
                For Each MyMeasureGroup In MyGroups
                    Dim MyNode As New Windows.Forms.TreeNode(MyMeasureGroup.Name, 29, 29)
                    MyNode.Tag = MyMeasureGroup
                    Me.TreeViewControl.Nodes.Add(MyNode)
                    'Add measures 
                    Me.AddMeasures(MyNode)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' ParentNode.Tag must already hold a CPMeasureGroup, which the assignment converts implicitly.
    ''' Measure nodes get no children of their own.
    ''' </summary>
    Private Sub AddMeasures(ByVal ParentNode As Windows.Forms.TreeNode)
        Dim MyMeasureGroup As Server.CPMeasureGroup = ParentNode.Tag
        If MyMeasureGroup.Measures Is Nothing Then Return
        If MyMeasureGroup.Measures.Count <= 0 Then Return
        Dim MyMeasures As Server.Measures = MyMeasureGroup.Measures
        'Now add members
        For Each MyMeasure As Server.Measure In MyMeasures
            Dim MyNode As Windows.Forms.TreeNode

            ' As with members, the image index only separates measures with and without a member
            ' expression.
            If MyMeasure.MemberExpression = "" Then
                MyNode = New Windows.Forms.TreeNode(MyMeasure.MemberCaption, 30, 30)
            Else
                MyNode = New Windows.Forms.TreeNode(MyMeasure.MemberCaption, 31, 31)
            End If
            MyNode.Tag = MyMeasure
            ParentNode.Nodes.Add(MyNode)
        Next
    End Sub
    ''' <summary>
    ''' Lazy loader called by BeforeExpand and by the path-expanding passes of ExtractMemberInfo and
    ''' PopulateTree. The node's Tag chooses the source: a Level loads its members and a Member
    ''' loads its children, with large sets going through the warning dialog. If nothing is added, a
    ''' placeholder is restored so the node can be tried again.
    ''' </summary>
    Private Sub AddMembers(ByVal ParentNode As Windows.Forms.TreeNode)
        If ParentNode Is Nothing Then Return
        If ParentNode.Tag Is Nothing Then Return
        Me.Cursor = Windows.Forms.Cursors.WaitCursor
        Dim MyAdomdMembers As Server.Members
        ' Select Case on a Boolean acts as an if/else. GetType Is matches only the exact runtime
        ' type, so a subclass of Server.Level or Server.Member would not take these branches;
        ' every tag test in this class follows the same pattern.
        Select Case ParentNode.Tag.GetType Is GetType(Server.Level)
            Case True
                Dim MyLevel As Server.Level = ParentNode.Tag
                ' Cardinality at or above the server's LargeLevelTreshold sends the choice of
                ' members to the warning dialog; below it, all members load directly.
                If MyLevel.Cardinality >= MyLevel.Server.LargeLevelTreshold Then
                    'Need to show the interface popup thatwarns about large member count in the level
                    MyAdomdMembers = SelectLevelMembers(MyLevel)
                Else
                    MyAdomdMembers = MyLevel.AdomdMembers
                End If

                Me.TreeViewControl.BeginUpdate()
                If Not MyAdomdMembers Is Nothing AndAlso MyAdomdMembers.Count > 0 Then
                    For Each MyMember As Server.Member In MyAdomdMembers
                        Dim MyNode As Windows.Forms.TreeNode
                        If MyMember.MemberExpression = "" Then
                            MyNode = New Windows.Forms.TreeNode(MyMember.MemberCaption, 33, 33)
                        Else
                            MyNode = New Windows.Forms.TreeNode(MyMember.MemberCaption, 34, 34)
                        End If
                        MyNode.Tag = MyMember
                        ParentNode.Nodes.Add(MyNode)
                        If MyMember.MemberChildrenCardinality > 0 Then
                            Dim MyTempNode As New Windows.Forms.TreeNode(DUMMY_NODE_CAPTION)
                            MyNode.Nodes.Add(MyTempNode)
                        End If
                    Next
                End If
                Me.TreeViewControl.EndUpdate()
            Case False
                If ParentNode.Tag.GetType Is GetType(Server.Member) Then
                    Dim MyStartMember As Server.Member = ParentNode.Tag
                    ' The dialog is shown only when the estimated child count exceeds the
                    ' threshold and the actual child count exceeds 900. Otherwise all children
                    ' load, even when the estimate is large.
                    If MyStartMember.MemberChildrenCardinality > MyStartMember.Server.LargeLevelTreshold Then
                        If MyStartMember.TrueChildCount > 900 Then
                            MyAdomdMembers = SelectChildMembers(MyStartMember)
                        Else
                            MyAdomdMembers = MyStartMember.AdomdChildren
                        End If
                    Else
                        MyAdomdMembers = MyStartMember.AdomdChildren
                    End If

                    Me.TreeViewControl.BeginUpdate()
                    If Not MyAdomdMembers Is Nothing AndAlso MyAdomdMembers.Count > 0 Then
                        For Each MyMember As Server.Member In MyAdomdMembers
                            ' Placeholder members are not shown. AddCascadeMembers adds their real
                            ' descendants straight under ParentNode, so the gap in the hierarchy
                            ' disappears from the tree.
                            If MyMember.MemberIsPlaceholder Then
                                'Add all chidlren First
                                Me.AddCascadeMembers(MyMember, ParentNode)
                            Else
                                Dim MyNode As Windows.Forms.TreeNode
                                If MyMember.MemberExpression = "" Then
                                    MyNode = New Windows.Forms.TreeNode(MyMember.MemberCaption, 33, 33)
                                Else
                                    MyNode = New Windows.Forms.TreeNode(MyMember.MemberCaption, 34, 34)
                                End If
                                MyNode.Tag = MyMember
                                ParentNode.Nodes.Add(MyNode)
                                If MyMember.MemberChildrenCardinality > 0 Then
                                    Dim MyTempNode As New Windows.Forms.TreeNode(DUMMY_NODE_CAPTION)
                                    MyNode.Nodes.Add(MyTempNode)
                                End If
                            End If
                        Next
                    End If
                    Me.TreeViewControl.EndUpdate()
                End If
        End Select
        ' When the load added nothing, for example because the warning dialog was not accepted, a
        ' placeholder is put back. AfterExpand then collapses the node, and a later expand runs
        ' the load again.
        If ParentNode.GetNodeCount(False) = 0 Then
            Dim MyTempNode As New Windows.Forms.TreeNode(DUMMY_NODE_CAPTION)
            ParentNode.Nodes.Add(MyTempNode)
        End If
        Me.Cursor = Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Flattens placeholder members: each real child of MyParentMember is added under MyParentNode,
    ''' and placeholder children recurse into the same node. For example, if P's children are X
    ''' (placeholder) and Y, and X's only child is Z, then P's node shows Z then Y. Both the
    ''' estimated and the actual child count are compared to LargeLevelTreshold before the warning
    ''' dialog is used.
    ''' </summary>
    Private Sub AddCascadeMembers(ByRef MyParentMember As Server.Member, ByRef MyParentNode As Windows.Forms.TreeNode)
        Dim MyAdomdMembers As Server.Members
        If MyParentMember.MemberChildrenCardinality > MyParentMember.Server.LargeLevelTreshold Then
            If MyParentMember.TrueChildCount > MyParentMember.Server.LargeLevelTreshold Then
                MyAdomdMembers = Me.SelectChildMembers(MyParentMember)
            Else
                MyAdomdMembers = MyParentMember.AdomdChildren
            End If
        Else
            MyAdomdMembers = MyParentMember.AdomdChildren
        End If

        If Not MyAdomdMembers Is Nothing AndAlso MyAdomdMembers.Count > 0 Then
            For Each MyMember As Server.Member In MyAdomdMembers
                If MyMember.MemberIsPlaceholder Then
                    'Add all chidlren First
                    Me.AddCascadeMembers(MyMember, MyParentNode)
                Else
                    Dim MyNode As Windows.Forms.TreeNode
                    If MyMember.MemberExpression = "" Then
                        MyNode = New Windows.Forms.TreeNode(MyMember.MemberCaption, 33, 33)
                    Else
                        MyNode = New Windows.Forms.TreeNode(MyMember.MemberCaption, 34, 34)
                    End If
                    MyNode.Tag = MyMember
                    MyParentNode.Nodes.Add(MyNode)
                    If MyMember.MemberChildrenCardinality > 0 Then
                        Dim MyTempNode As New Windows.Forms.TreeNode(DUMMY_NODE_CAPTION)
                        MyNode.Nodes.Add(MyTempNode)
                    End If
                End If
            Next
        End If
    End Sub
#End Region
#Region " Cascading Members Return Function "
    ''' <summary>
    ''' Shows the large-level warning dialog modally, handing over this form's image lists for its
    ''' icons. It returns the members the dialog picked, or Nothing when the dialog was not
    ''' accepted. The dialog is disposed before returning, and only its members collection is kept.
    ''' </summary>
    Private Function SelectLevelMembers(ByRef StartLevel As Server.Level) As Server.Members
        Dim MyMembers As Server.Members = Nothing
        Dim MyDialog As New DialogSelectMembersWarning(StartLevel, "")
        MyDialog.ImageList16 = Me.ImageList16

        MyDialog.ImageList16Olap = Me.ImageList16Olap
        MyDialog.SetButtonIcons()
        MyDialog.ShowDialog(Me)
        If MyDialog.DialogOk Then
            MyMembers = MyDialog.Members
        End If
        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing
        Return MyMembers
    End Function
    ''' <summary>
    ''' Works like SelectLevelMembers, but the warning dialog starts from a member and picks among
    ''' that member's children.
    ''' </summary>
    Private Function SelectChildMembers(ByRef StartMember As Server.Member) As Server.Members
        Dim MyMembers As Server.Members = Nothing
        Dim MyDialog As New DialogSelectMembersWarning(StartMember, "")

        MyDialog.ImageList16 = Me.ImageList16
        MyDialog.ImageList16Olap = Me.ImageList16Olap
        MyDialog.SetButtonIcons()
        MyDialog.ShowDialog(Me)
        If MyDialog.DialogOk Then
            MyMembers = MyDialog.Members
        End If
        MyDialog.Close()
        MyDialog.Dispose()
        MyDialog = Nothing
        Return MyMembers
    End Function
#End Region
#Region " Member Checks and UnChecks "
    ''' <summary>
    ''' Gives every descendant of MyTreeNode the same check state, whether the descendant is loaded
    ''' or a placeholder.
    ''' </summary>
    Private Sub CheckAllChildNodes(ByVal MyTreeNode As Windows.Forms.TreeNode, ByVal nodeChecked As Boolean)
        Dim MyNode As Windows.Forms.TreeNode
        For Each MyNode In MyTreeNode.Nodes
            MyNode.Checked = nodeChecked
            If MyNode.Nodes.Count > 0 Then
                Me.CheckAllChildNodes(MyNode, nodeChecked)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Clears the check of every ancestor of ParentNode up to the root; ParentNode itself keeps its
    ''' state.
    ''' </summary>
    Private Sub UnCheckParentNodes(ByVal ParentNode As Windows.Forms.TreeNode)
        Try
            Dim MyParentNode As Windows.Forms.TreeNode = ParentNode.Parent

            While Not MyParentNode Is Nothing
                MyParentNode.Checked = False
                MyParentNode = MyParentNode.Parent
            End While
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Recursive half of OnButtonOk's walk over loaded nodes. It appends the unique names of
    ''' checked members and local calculated members to mvarMdxCommand and collects checked measures
    ''' into mvarInternalMeasures. It takes unique names only, never WITH expressions.
    ''' </summary>
    Private Sub CheckNodeSelected(ByVal MyNodes As Windows.Forms.TreeNodeCollection)
        Dim MyNode As Windows.Forms.TreeNode
        Dim MyMember As Server.Member
        Dim MyInternaMeasure As Server.Measure
        For Each MyNode In MyNodes
            If MyNode.Checked Then
                If Not MyNode.Tag Is Nothing Then
                    Select Case MyNode.Tag.GetType Is GetType(Server.Member)
                        Case True
                            MyMember = MyNode.Tag
                            mvarMdxCommand += MyMember.UniqueName + "|"

                        Case False
                            Select Case MyNode.Tag.GetType() Is GetType(Server.LocalCalculatedMember)
                                Case True
                                    mvarMdxCommand += CType(MyNode.Tag, Server.LocalCalculatedMember).UniqueName + "|"
                                Case False
                                    'Check for considered measures as a sepearte member
                                    Select Case MyNode.Tag.GetType() Is GetType(Server.Measure)
                                        Case True
                                            MyInternaMeasure = MyNode.Tag
                                            ' Created on the first checked measure. OnButtonOk
                                            ' sets it to Nothing beforehand, so if it exists
                                            ' afterwards at least one measure was checked.
                                            If mvarInternalMeasures Is Nothing Then
                                                mvarInternalMeasures = New InternalMeasures
                                            End If
                                            mvarInternalMeasures.Add(MyInternaMeasure)
                                    End Select
                            End Select
                    End Select
                End If
            End If
            ' A subtree whose only child is the placeholder was never loaded, so it holds nothing
            ' checked and is skipped.
            If MyNode.GetNodeCount(False) > 0 Then
                If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then

                Else
                    Me.CheckNodeSelected(MyNode.Nodes)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Walks the subtree and sets mvarIsNodeChecked as soon as it finds any checked node tagged as
    ''' a member. Once the flag is set, the early return at the top makes further calls do nothing.
    ''' </summary>
    Private Sub UpdatButtonStatus(ByVal MyTreeNode As Windows.Forms.TreeNode)
        If mvarIsNodeChecked Then Return
        Dim MyNode As Windows.Forms.TreeNode
        For Each MyNode In MyTreeNode.Nodes
            If Not MyNode.Tag Is Nothing Then
                Select Case MyNode.Tag.GetType() Is GetType(Server.Member)
                    Case True
                        If MyNode.Checked Then
                            mvarIsNodeChecked = True
                            Return
                        End If
                End Select
            End If
            If MyNode.Nodes.Count > 0 Then
                Me.UpdatButtonStatus(MyNode)
            End If
        Next
    End Sub
#End Region
#Region "Dialog Operators "
    ''' <summary>
    ''' Marks the dialog as not accepted and hides it; MdxCommand and WithMemberExpression keep
    ''' whatever an earlier OK produced.
    ''' </summary>
    Private Sub OnButtonCancel(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles ButtonCancel.Click
        Try
            mvarDialogOk = False
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Turns the checked nodes into the dialog's result. Root nodes are read here and deeper loaded
    ''' nodes through CheckNodeSelected; checked measures then pull in the user measures their WITH
    ''' expressions name. With no selection a message appears and the dialog stays open; an
    ''' exception also leaves it open, with no message.
    ''' </summary>
    Private Sub OnButtonOk(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles ButtonOk.Click
        Try
            Dim MySeparator As String = ""
            ' The outputs are reset at each OK, so a second press rebuilds them from the current
            ' checks.
            mvarMdxCommand = ""
            mvarWithMemberExpression = ""
            mvarInternalMeasures = Nothing
            If Me.TreeViewControl.GetNodeCount(False) > 0 Then
                Dim MyNode As Windows.Forms.TreeNode
                Dim MyMember As Server.Member
                Dim MyInternalMeasure As Server.Measure
                ' A checked parent and a checked child both contribute. Nothing removes members
                ' covered by a checked ancestor, and a checked parent does not pull in its
                ' unloaded children.
                For Each MyNode In Me.TreeViewControl.Nodes
                    If MyNode.Checked Then
                        If Not MyNode.Tag Is Nothing Then
                            Select Case MyNode.Tag.GetType Is GetType(Server.Member)
                                Case True
                                    MyMember = MyNode.Tag
                                    mvarMdxCommand += MyMember.UniqueName + "|"
                                Case False
                                    Select Case MyNode.Tag.GetType() Is GetType(Server.LocalCalculatedMember)
                                        Case True
                                            mvarMdxCommand += CType(MyNode.Tag, Server.LocalCalculatedMember).UniqueName + "|"
                                            ' A local calculated member also needs its WITH
                                            ' expression, which is pipe-terminated like the names.
                                            mvarWithMemberExpression += CType(MyNode.Tag, Server.LocalCalculatedMember).WithMemberExpression + "|"
                                        Case False
                                            Select Case MyNode.Tag.GetType() Is GetType(Server.Measure)
                                                Case True
                                                    MyInternalMeasure = MyNode.Tag
                                                    If mvarInternalMeasures Is Nothing Then
                                                        mvarInternalMeasures = New InternalMeasures
                                                    End If
                                                    mvarInternalMeasures.Add(MyInternalMeasure)
                                            End Select
                                    End Select
                            End Select
                        End If
                    End If
                    If MyNode.GetNodeCount(False) > 0 Then
                        If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then

                        Else
                            Me.CheckNodeSelected(MyNode.Nodes)
                        End If
                    End If
                Next
            End If

            ' Checked measure names go into the command and MyStrings, then
            ' ExtractAdditionMeasures adds other user measures each one's WITH expression names.
            ' The collection is rebuilt from MyStrings, keeping user measures on mvarLevel that
            ' have a WITH expression. Example: checked Margin whose expression names
            ' [Measures].[Cost] gives MyStrings {Margin, Cost}; if both are calculated, both
            ' expressions are appended, but only Margin is in the command.
            If Not mvarInternalMeasures Is Nothing Then
                If mvarInternalMeasures.Count > 0 Then
                    Dim MyStrings As New Strings.CPStrings
                    Dim MyInternalMeasure As Server.Measure
                    For Each MyInternalMeasure In mvarInternalMeasures
                        mvarMdxCommand += MyInternalMeasure.UniqueName + "|"
                        MyStrings.Add(MyInternalMeasure.UniqueName)
                    Next
                    ' Only the originally checked measures are scanned, so references are followed
                    ' one step deep.
                    For Each MyInternalMeasure In mvarInternalMeasures
                        Me.ExtractAdditionMeasures(MyStrings, MyInternalMeasure)
                    Next
                    If MyStrings.Count > 0 Then
                        ' Cleared rather than set to Nothing, because ExtractWithMeasures adds to
                        ' this same collection.
                        mvarInternalMeasures.Clear()
                        Dim i As Integer
                        For i = 0 To MyStrings.Count - 1
                            Me.ExtractWithMeasures(MyStrings(i))
                        Next
                    End If
                End If
                ' Each kept measure's WITH expression is appended with a trailing pipe.
                ' InternalMeasures has already dropped duplicate names, so a measure reached both
                ' directly and by reference contributes once.
                If mvarInternalMeasures.Count > 0 Then
                    'Add the Additional Measures in the as a normal command
                    Dim MyInternalMeasure As Server.Measure
                    For Each MyInternalMeasure In mvarInternalMeasures
                        If MyInternalMeasure.WithMemberExpression <> "" Then
                            If mvarWithMemberExpression Is Nothing Then
                                mvarWithMemberExpression = ""
                            End If
                            mvarWithMemberExpression += MyInternalMeasure.WithMemberExpression + "|"
                        End If
                    Next
                End If
            End If
            ' Measures alone also fill the command, so the message appears only when no member,
            ' local calculated member or measure is checked.
            If mvarMdxCommand.Equals(String.Empty) Then
                MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' Removes the final pipe, then puts a comma before each remaining pipe. For
                ' example, "[D].[A]|[D].[B]|" becomes "[D].[A]|[D].[B]" and then
                ' "[D].[A],|[D].[B]", while a single "[D].[A]|" becomes "[D].[A]". The result then
                ' passes through CommonRoutines.OptimizeMdxCommand.
                If Microsoft.VisualBasic.Right(mvarMdxCommand, 1).Equals("|") Then
                    mvarMdxCommand = Mid(mvarMdxCommand, 1, mvarMdxCommand.Length - 1)
                    mvarMdxCommand = Replace(mvarMdxCommand, "|", ",|")
                End If
                mvarMdxCommand = CommonRoutines.OptimizeMdxCommand(mvarMdxCommand)
                ' The form is hidden, not closed, so the caller can still read DialogOk,
                ' MdxCommand and WithMemberExpression.
                mvarDialogOk = True
                Me.Hide()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the same help topic in Croatian for the hr-HR culture and in English in every other
    ''' case, including an empty culture name and no culture set.
    ''' </summary>
    Private Sub OnButtonHelp(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles ButtonHelp.Click
        Try
            If My.Resources.CubePlayerLocalization.Culture Is Nothing = False Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString()
                    Case "hr-HR"
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic( _
                        Me.Handle, _
                        Connectors.MSOlap80.Constants.HTMLHelp.Mappings.IDH_DIALOG_REMOVEMEMBERS, _
                        Connectors.MSOlap80.Constants.LanguageEnum.Croatian)
                        Exit Sub
                    Case ""
                        Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic( _
                            Me.Handle, _
                            Connectors.MSOlap80.Constants.HTMLHelp.Mappings.IDH_DIALOG_REMOVEMEMBERS, _
                            Connectors.MSOlap80.Constants.LanguageEnum.English)
                        Exit Sub
                End Select
            End If
            Connectors.MSOlap80.Constants.HTMLHelp.HTMLHelp.ShowHelpTopic( _
                Me.Handle, _
                Connectors.MSOlap80.Constants.HTMLHelp.Mappings.IDH_DIALOG_REMOVEMEMBERS, _
                Connectors.MSOlap80.Constants.LanguageEnum.English)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Adds to MyStrings the unique name of each other measure in the user groups of MyMeasure's
    ''' level whose unique name occurs, ignoring case, in MyMeasure's WITH expression. MyStrings is
    ''' created if it is passed as Nothing, and the ByRef parameter hands it back. Exceptions are
    ''' swallowed, so a failing group ends the scan with whatever was found so far.
    ''' </summary>
    Private Sub ExtractAdditionMeasures(ByRef MyStrings As Strings.CPStrings, ByRef MyMeasure As Server.Measure)
        Try
            If MyStrings Is Nothing Then MyStrings = New Strings.CPStrings
            If MyMeasure.Level Is Nothing Then Return
            If MyMeasure.Level.UserMeasureGroups Is Nothing Then Return
            If MyMeasure.Level.UserMeasureGroups.Count <= 0 Then Return
            Dim MyMeasureGroup As Server.CPMeasureGroup
            For Each MyMeasureGroup In MyMeasure.Level.UserMeasureGroups
                If MyMeasureGroup.Measures.Count > 0 Then
                    Dim MyInternalMeasure As Server.Measure
                    For Each MyInternalMeasure In MyMeasureGroup.Measures
                        ' Skipping the measure itself keeps it from being listed a second time.
                        If Not MyInternalMeasure.UniqueName.Equals(MyMeasure.UniqueName) Then
                            If MyMeasure.WithMemberExpression.ToUpper().Contains(MyInternalMeasure.UniqueName.ToUpper()) Then
                                MyStrings.Add(MyInternalMeasure.UniqueName)
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Adds to mvarInternalMeasures each user measure on mvarLevel whose unique name equals
    ''' MyUniqueName and whose WITH expression is not empty; measures without one are dropped. It
    ''' needs a measure level and an existing mvarInternalMeasures, which OnButtonOk provides.
    ''' </summary>
    Private Sub ExtractWithMeasures(ByRef MyUniqueName As String)
        Try
            If mvarLevel Is Nothing Then Return
            If mvarLevel.IsMeasureLevel = False Then Return
            If mvarLevel.UserMeasureGroups Is Nothing Then Return
            If mvarLevel.UserMeasureGroups.Count <= 0 Then Return
            Dim MyMeasureGroup As Server.CPMeasureGroup
            For Each MyMeasureGroup In mvarLevel.UserMeasureGroups
                If MyMeasureGroup.Measures.Count > 0 Then
                    Dim MyInternalMeasure As Server.Measure
                    For Each MyInternalMeasure In MyMeasureGroup.Measures
                        ' This match is exact and case-sensitive, unlike the search in
                        ' ExtractAdditionMeasures.
                        If MyInternalMeasure.UniqueName.Equals(MyUniqueName) AndAlso _
                            Not MyInternalMeasure.WithMemberExpression = "" Then
                            mvarInternalMeasures.Add(MyInternalMeasure)
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' GetNodeAt matches the whole row under the point. The Bounds test keeps only hits on the
    ''' node's label, so blank space to the right of a caption gives no node.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As Windows.Forms.TreeNode
        Dim MyNode As Windows.Forms.TreeNode = Me.TreeViewControl.GetNodeAt(x, y)
        If Not MyNode Is Nothing Then
            Dim pt As New Point
            pt.X = x
            pt.Y = y
            If MyNode.Bounds.Contains(pt) Then Return MyNode
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Shows the hovered node's ShortTooltip, chosen by the exact type of its Tag. Measure group
    ''' tags, untagged nodes and misses give an empty tooltip.
    ''' </summary>
    Private Sub TreeViewControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseMove
        Dim sTooltip As String = String.Empty
        Dim MyNode As Windows.Forms.TreeNode = Me.NodeHitTest(e.X, e.Y)
        If MyNode Is Nothing Then
            mvarMembersTooltip.ToolTipText = String.Empty
        ElseIf MyNode.Tag Is Nothing Then
            mvarMembersTooltip.ToolTipText = String.Empty
        Else
            Try
                Select Case MyNode.Tag.GetType() Is GetType(Server.Dimension)
                    Case True
                        sTooltip = CType(MyNode.Tag, Server.Dimension).ShortTooltip
                    Case False
                        Select Case MyNode.Tag.GetType() Is GetType(Server.Heirarchy)
                            Case True
                                sTooltip = CType(MyNode.Tag, Server.Heirarchy).ShortTooltip
                            Case False
                                Select Case MyNode.Tag.GetType() Is GetType(Server.Level)
                                    Case True
                                        sTooltip = CType(MyNode.Tag, Server.Level).ShortTooltip
                                    Case False
                                        Select Case MyNode.Tag.GetType() Is GetType(Server.Member)
                                            Case True
                                                sTooltip = CType(MyNode.Tag, Server.Member).ShortTooltip
                                            Case False
                                                Select Case MyNode.Tag.GetType() Is GetType(Server.Measure)
                                                    Case True
                                                        sTooltip = CType(MyNode.Tag, Server.Measure).ShortTooltip
                                                End Select
                                        End Select

                                End Select
                        End Select
                End Select
            Catch ex As Exception
                sTooltip = String.Empty
            End Try
            ' The text is assigned only when it changes, so moving within one label does not reset
            ' the tooltip.
            If sTooltip <> Me.mvarMembersTooltip.ToolTipText Then
                Me.mvarMembersTooltip.ToolTipText = sTooltip
            End If
        End If
    End Sub
    ''' <summary>
    ''' Works with AddMembers: when a load yields nothing but the restored placeholder, the node is
    ''' collapsed again rather than showing a fake child.
    ''' </summary>
    Private Sub TreeViewControl_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterExpand
        Dim MyNode As Windows.Forms.TreeNode = e.Node
        If MyNode Is Nothing Then Return
        If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then
            MyNode.Collapse()
        End If
    End Sub
    ''' <summary>
    ''' Loads children only on the first expand, recognised by a single placeholder child. After
    ''' that, real children are present and the handler exits.
    ''' </summary>
    Private Sub TreeViewControl_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewControl.BeforeExpand
        Dim MyNode As Windows.Forms.TreeNode = e.Node
        If MyNode Is Nothing Then Return
        If MyNode.GetNodeCount(False) <> 1 Or MyNode.Nodes(0).Text <> Me.DUMMY_NODE_CAPTION Then
            Exit Sub
        End If
        MyNode.Nodes.Clear()
        'Fill
        AddMembers(MyNode)
    End Sub

    ''' <summary>
    ''' On a measure level, a mouse or key check on a measure is copied to every node of the same measure,
    ''' for example one listed in both a default and a user group.
    ''' </summary>
    Private Sub OnTreeviewAfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) _
    Handles TreeViewControl.AfterCheck
        ' mvarFirstPass is raised around each copied assignment so those changes don't re-enter
        ' this handler. The ByMouse and ByKeyboard test below also filters them, because checks set in code
        ' arrive with a different action.
        If mvarFirstPass Then Return
        If mvarLevel Is Nothing Then Return
        If mvarLevel.IsMeasureLevel = False Then Return
        ' Reset on every check so CheckAllMeasureNodes never reuses the measure from an earlier
        ' click.
        mvarSelectedMeasure = Nothing
        If e.Action = TreeViewAction.ByMouse OrElse e.Action = TreeViewAction.ByKeyboard Then
            If e.Node Is Nothing Then Return
            If e.Node.Tag Is Nothing Then Return
            If Not e.Node.Tag.GetType Is GetType(Server.Measure) Then Return
            mvarSelectedMeasure = CType(e.Node.Tag, Server.Measure)
            If mvarSelectedMeasure Is Nothing Then Return
            ' On a measure level the root nodes are the group nodes built by AddMeasureGroups, so
            ' matching happens in CheckAllMeasureNodes as it descends into each group. The clicked
            ' node is also given its own state again, which changes nothing.
            If Me.TreeViewControl.GetNodeCount(False) > 0 Then
                For Each MyNode As Windows.Forms.TreeNode In Me.TreeViewControl.Nodes
                    If Not MyNode.Tag Is Nothing Then
                        Select Case MyNode.Tag.GetType Is GetType(Server.Measure)
                            Case True
                                Dim MyMeasure As Server.Measure = MyNode.Tag
                                If MyMeasure.UniqueName.Equals(mvarSelectedMeasure.UniqueName) Then
                                    'Now check it
                                    mvarFirstPass = True
                                    MyNode.Checked = e.Node.Checked
                                    mvarFirstPass = False
                                End If
                        End Select
                    End If
                    'Find the measure
                    If MyNode.Nodes.Count > 0 Then
                        CheckAllMeasureNodes(MyNode, e.Node.Checked)
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Recursively gives nodeChecked to every node whose measure has the same unique name as
    ''' mvarSelectedMeasure, raising mvarFirstPass around each assignment.
    ''' </summary>
    Private Sub CheckAllMeasureNodes(ByVal MyTreeNode As Windows.Forms.TreeNode, ByVal nodeChecked As Boolean)
        Dim MyNode As Windows.Forms.TreeNode
        For Each MyNode In MyTreeNode.Nodes
            If Not MyNode.Tag Is Nothing Then
                Select Case MyNode.Tag.GetType Is GetType(Server.Measure)
                    Case True
                        Dim MyMeasure As Server.Measure = MyNode.Tag
                        If MyMeasure.UniqueName.Equals(mvarSelectedMeasure.UniqueName) Then
                            'Now check it
                            mvarFirstPass = True
                            MyNode.Checked = nodeChecked
                            mvarFirstPass = False
                        End If
                End Select
            End If
            If MyNode.Nodes.Count > 0 Then
                Me.CheckAllMeasureNodes(MyNode, nodeChecked)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pre-checks the tree from query members. First ExtractMemberInfo expands the tree along each
    ''' member's ancestor path so nested members get nodes; then each member is matched by unique
    ''' name against root nodes and loaded descendants, and the matching node is checked. Call it
    ''' after construction and before showing; the list is stored even when empty or Nothing.
    ''' </summary>
    Public Sub InitailiseControlState(ByRef MyMdxTableCellMembers As QueryTableParserMembers)
        mvarMdxTableParserMembers = MyMdxTableCellMembers
        If MyMdxTableCellMembers Is Nothing Then Exit Sub
        If MyMdxTableCellMembers.Count <= 0 Then Exit Sub
        ' Nothing can be matched in an empty tree, for example when the constructor found no
        ' level.
        If Me.TreeViewControl.GetNodeCount(False) = 0 Then Exit Sub
        Dim MyMdxMember As QueryTableParserMember
        For Each MyMdxMember In MyMdxTableCellMembers
            Me.ExtractMemberInfo(MyMdxMember)
        Next
        For Each MyMdxMember In MyMdxTableCellMembers
            ' Exit For leaves only this loop over root nodes once a root matches. Root nodes
            ' before the match have already had their loaded subtrees searched.
            For Each MyNode As Windows.Forms.TreeNode In Me.TreeViewControl.Nodes
                If Not MyNode.Tag Is Nothing Then
                    Select Case MyNode.Tag.GetType Is GetType(Server.Member)
                        Case True
                            Dim MyMember As Server.Member = MyNode.Tag
                            If MyMember.UniqueName.Equals(MyMdxMember.UniqueName) Then
                                MyNode.Checked = True
                                Exit For
                            End If
                        Case False
                            Select Case MyNode.Tag.GetType Is GetType(Server.Measure)
                                Case True
                                    Dim MyMeasure As Server.Measure = MyNode.Tag
                                    If MyMeasure.UniqueName.Equals(MyMdxMember.UniqueName) Then
                                        MyNode.Checked = True
                                        Exit For
                                    End If
                            End Select
                    End Select
                End If
                If MyNode.GetNodeCount(False) > 0 Then
                    If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then

                    Else
                        Me.CheckAllChildNodes(MyMdxMember, MyNode.Nodes)
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Same as the parser-member overload but for ADOMD members; this list is not stored.
    ''' </summary>
    Public Sub InitailiseControlState(ByRef MyAdomdMembers As QueryAdomdCellMembers)
        If MyAdomdMembers Is Nothing Then Exit Sub
        If MyAdomdMembers.Count <= 0 Then Exit Sub
        If Me.TreeViewControl.GetNodeCount(False) = 0 Then Exit Sub
        Dim MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member
        For Each MyAdomdMember In MyAdomdMembers
            Me.ExtractMemberInfo(MyAdomdMember)
        Next

        For Each MyAdomdMember In MyAdomdMembers
            For Each MyNode As Windows.Forms.TreeNode In Me.TreeViewControl.Nodes
                If Not MyNode.Tag Is Nothing Then
                    Select Case MyNode.Tag.GetType Is GetType(Server.Member)
                        Case True
                            Dim MyMember As Server.Member = MyNode.Tag
                            If MyMember.UniqueName.Equals(MyAdomdMember.UniqueName) Then
                                MyNode.Checked = True
                                Exit For
                            End If
                        Case False
                            Select Case MyNode.Tag.GetType Is GetType(Server.Measure)
                                Case True
                                    Dim MyMeasure As Server.Measure = MyNode.Tag
                                    If MyMeasure.UniqueName.Equals(MyAdomdMember.UniqueName) Then
                                        MyNode.Checked = True
                                        Exit For
                                    End If
                            End Select
                    End Select
                End If
                If MyNode.GetNodeCount(False) > 0 Then
                    If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then

                    Else
                        Me.CheckAllChildNodes(MyAdomdMember, MyNode.Nodes)
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Searches loaded nodes for the member by unique name. The first match at a level is checked
    ''' and ends that level's scan, while nodes before it have already had their loaded subtrees
    ''' searched. Subtrees holding only a placeholder are skipped.
    ''' </summary>
    Private Sub CheckAllChildNodes(ByRef MyMdxTableCellMember As QueryTableParserMember, ByVal MyNodes As Windows.Forms.TreeNodeCollection)
        Dim MyNode As Windows.Forms.TreeNode
        For Each MyNode In MyNodes
            If MyNode.Tag Is Nothing = False Then

                Select Case MyNode.Tag.GetType Is GetType(Server.Member)
                    Case True
                        Dim MyMember As Server.Member = MyNode.Tag
                        If MyMember.UniqueName.Equals(MyMdxTableCellMember.UniqueName) Then
                            MyNode.Checked = True
                            Exit For
                        End If
                    Case False
                        Select Case MyNode.Tag.GetType Is GetType(Server.Measure)
                            Case True
                                Dim MyMeasure As Server.Measure = MyNode.Tag
                                If MyMeasure.UniqueName.Equals(MyMdxTableCellMember.UniqueName) Then
                                    MyNode.Checked = True
                                    Exit For
                                End If
                        End Select
                End Select
            End If
            If MyNode.GetNodeCount(False) > 0 Then
                If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then

                Else
                    Me.CheckAllChildNodes(MyMdxTableCellMember, MyNode.Nodes)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same search as the parser-member overload, for an ADOMD member.
    ''' </summary>
    Private Sub CheckAllChildNodes(ByRef MyMdxTableCellMember As Microsoft.AnalysisServices.AdomdClient.Member, ByVal MyNodes As Windows.Forms.TreeNodeCollection)
        Dim MyNode As Windows.Forms.TreeNode
        For Each MyNode In MyNodes
            If MyNode.Tag Is Nothing = False Then

                Select Case MyNode.Tag.GetType Is GetType(Server.Member)
                    Case True
                        Dim MyMember As Server.Member = MyNode.Tag
                        If MyMember.UniqueName.Equals(MyMdxTableCellMember.UniqueName) Then
                            MyNode.Checked = True
                            Exit For
                        End If
                    Case False
                        Select Case MyNode.Tag.GetType Is GetType(Server.Measure)
                            Case True
                                Dim MyMeasure As Server.Measure = MyNode.Tag
                                If MyMeasure.UniqueName.Equals(MyMdxTableCellMember.UniqueName) Then
                                    MyNode.Checked = True
                                    Exit For
                                End If
                        End Select
                End Select
            End If
            If MyNode.GetNodeCount(False) > 0 Then
                If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then

                Else
                    Me.CheckAllChildNodes(MyMdxTableCellMember, MyNode.Nodes)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fetches the member's ancestors with one MDX query and expands the tree down to the member's
    ''' parent, so the member's own node exists when checking starts. A member at depth 0 needs no
    ''' query and the method ends. Any failure, including a failed query or a missing level, is
    ''' swallowed.
    ''' </summary>
    Private Sub ExtractMemberInfo(ByRef MyMdxTableCellMember As QueryTableParserMember)
        Try
            Dim MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet = Nothing
            Dim a As Integer
            If MyMdxTableCellMember.LevelDepth > 0 Then
                Dim MdxBuilder As String = "SELECT" & vbNewLine
                MdxBuilder += "{" + vbNewLine
                ' Distance runs from LevelDepth down to 0, and MDX Ancestor with distance 0
                ' returns the member itself. For depth 2 the set is Ancestor(U,2), Ancestor(U,1),
                ' Ancestor(U,0): the top-level ancestor, the parent, then U.
                For a = MyMdxTableCellMember.LevelDepth To 0 Step -1
                    MdxBuilder += "Ancestor("
                    MdxBuilder += MyMdxTableCellMember.UniqueName + ","
                    MdxBuilder += a.ToString()
                    MdxBuilder += ")"
                    If a > 0 Then
                        MdxBuilder += "," & vbNewLine
                    Else
                        MdxBuilder += vbNewLine
                    End If
                Next
                MdxBuilder += "}" & vbNewLine
                MdxBuilder += "ON AXIS(0)" & vbNewLine
                MdxBuilder += "FROM" & vbNewLine
                ' The query runs against mvarLevel's cube, so the member must belong to that cube.
                MdxBuilder += "[" + Me.mvarLevel.Cube.Name + "]"
                Dim MyError As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                MyCellSet = Me.mvarLevel.Cube.ExecuteCellSet(MdxBuilder, MyError)
            End If
            If MyCellSet Is Nothing Then Exit Sub
            If MyCellSet.Axes(0).Positions.Count <= 0 Then Exit Sub
            Dim MyNewMembers As New QueryContext.QueryTableParserMembers()
            For Each MyPosition As Microsoft.AnalysisServices.AdomdClient.Position In MyCellSet.Axes(0).Positions
                For Each MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member In MyPosition.Members
                    Dim MyLevel As Server.Level = Nothing
                    ' Each returned member is wrapped with the cube level found from its level
                    ' name, falling back to mvarLevel. The caption, the original member's axis
                    ' index and the unique name are copied over.
                    MyLevel = Me.mvarLevel.Cube.LevelFromUniqueName(MyAdomdMember.LevelName)
                    Dim MyParserMember As QueryTableParserMember
                    If Not MyLevel Is Nothing Then
                        MyParserMember = New QueryTableParserMember(MyAdomdMember, MyLevel)
                    Else
                        MyParserMember = New QueryTableParserMember(MyAdomdMember, Me.mvarLevel)
                    End If
                    MyParserMember.Caption = MyAdomdMember.Caption
                    MyParserMember.TableAxisIndex = MyMdxTableCellMember.TableAxisIndex
                    MyParserMember.FullName = MyAdomdMember.UniqueName
                    MyNewMembers.Add(MyParserMember)
                Next
            Next
            If MyNewMembers Is Nothing Then Return
            If MyNewMembers.Count <= 0 Then Return
            ' A root member is expanded only when it is on the ancestor path and the path holds a
            ' deeper member other than itself. The walk therefore stops at the target without
            ' loading the target's children. For Root (depth 0), Parent (1) and Target (2), Root
            ' and Parent are expanded and Target is not.
            For Each MyNode As Windows.Forms.TreeNode In Me.TreeViewControl.Nodes
                Dim bExpand As Boolean = False
                If Not MyNode.Tag Is Nothing Then
                    Select Case MyNode.Tag.GetType() Is GetType(Server.Member)
                        Case True
                            Dim MyMember As Server.Member = MyNode.Tag
                            For a = 0 To MyNewMembers.Count - 1
                                If MyMember.UniqueName.Equals(MyNewMembers(a).UniqueName) Then
                                    bExpand = True
                                    Exit For
                                End If
                            Next
                            If bExpand Then
                                bExpand = False
                                For a = 0 To MyNewMembers.Count - 1
                                    If Not MyMember.UniqueName.Equals(MyNewMembers(a).UniqueName) AndAlso MyNewMembers(a).LevelDepth > MyMember.LevelDepth Then
                                        bExpand = True
                                        Exit For
                                    End If
                                Next
                            End If
                            If bExpand Then
                                ' When still unloaded, children are loaded now, possibly through
                                ' the warning dialog. The node is then expanded and PopulateTree
                                ' continues down the path, or the node is collapsed if nothing
                                ' loaded.
                                If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then
                                    MyNode.Nodes.Clear()
                                    Me.AddMembers(MyNode)
                                    If MyNode.GetNodeCount(False) > 0 Then
                                        If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then
                                            MyNode.Collapse()
                                        Else
                                            MyNode.Expand()
                                            Me.PopulateTree(MyNewMembers, MyMdxTableCellMember, MyNode.Nodes)
                                        End If
                                    End If
                                Else
                                    ' When already loaded, the walk descends only into an expanded
                                    ' node; a loaded but collapsed node is left as it is.
                                    If MyNode.IsExpanded Then
                                        Me.PopulateTree(MyNewMembers, MyMdxTableCellMember, MyNode.Nodes)
                                    End If
                                End If
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same as the parser-member overload, but it works on ADOMD members directly without wrapping
    ''' them.
    ''' </summary>
    Private Sub ExtractMemberInfo(ByRef MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member)
        Try
            Dim MyCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet = Nothing
            Dim a As Integer
            If MyAdomdMember.LevelDepth > 0 Then
                Dim MdxBuilder As String = "SELECT" & vbNewLine
                MdxBuilder += "{" + vbNewLine
                For a = MyAdomdMember.LevelDepth To 0 Step -1
                    MdxBuilder += "Ancestor("
                    MdxBuilder += MyAdomdMember.UniqueName + ","
                    MdxBuilder += a.ToString()
                    MdxBuilder += ")"
                    If a > 0 Then
                        MdxBuilder += "," & vbNewLine
                    Else
                        MdxBuilder += vbNewLine
                    End If
                Next
                MdxBuilder += "}" & vbNewLine
                MdxBuilder += "ON AXIS(0)" & vbNewLine
                MdxBuilder += "FROM" & vbNewLine
                MdxBuilder += "[" + Me.mvarLevel.Cube.Name + "]"
                Dim MyError As Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
                MyCellSet = Me.mvarLevel.Cube.ExecuteCellSet(MdxBuilder, MyError)
            End If
            If MyCellSet Is Nothing Then Exit Sub
            If MyCellSet.Axes(0).Positions.Count <= 0 Then Exit Sub
            Dim MyNewMembers As New QueryContext.QueryAdomdCellMembers()
            For Each MyPosition As Microsoft.AnalysisServices.AdomdClient.Position In MyCellSet.Axes(0).Positions
                For Each MyAdomdMemberLevel As Microsoft.AnalysisServices.AdomdClient.Member In MyPosition.Members
                    MyNewMembers.Add(MyAdomdMemberLevel)
                Next
            Next
            If MyNewMembers Is Nothing Then Return
            If MyNewMembers.Count <= 0 Then Return
            For Each MyNode As Windows.Forms.TreeNode In Me.TreeViewControl.Nodes
                Dim bExpand As Boolean = False
                If Not MyNode.Tag Is Nothing Then
                    Select Case MyNode.Tag.GetType() Is GetType(Server.Member)
                        Case True
                            Dim MyMember As Server.Member = MyNode.Tag
                            For a = 0 To MyNewMembers.Count - 1
                                If MyMember.UniqueName.Equals(MyNewMembers(a).UniqueName) Then
                                    bExpand = True
                                    Exit For
                                End If
                            Next
                            If bExpand Then
                                bExpand = False
                                For a = 0 To MyNewMembers.Count - 1
                                    If Not MyMember.UniqueName.Equals(MyNewMembers(a).UniqueName) AndAlso MyNewMembers(a).LevelDepth > MyMember.LevelDepth Then
                                        bExpand = True
                                        Exit For
                                    End If
                                Next
                            End If
                            If bExpand Then
                                If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then
                                    MyNode.Nodes.Clear()
                                    Me.AddMembers(MyNode)
                                    If MyNode.GetNodeCount(False) > 0 Then
                                        If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then
                                            MyNode.Collapse()
                                        Else
                                            MyNode.Expand()
                                            Me.PopulateTree(MyNewMembers, MyAdomdMember, MyNode.Nodes)
                                        End If
                                    End If
                                Else
                                    If MyNode.IsExpanded Then
                                        Me.PopulateTree(MyNewMembers, MyAdomdMember, MyNode.Nodes)
                                    End If
                                End If
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Recursive step of the path expansion, applying ExtractMemberInfo's expand rule to one node
    ''' collection and descending as nodes are expanded.
    ''' </summary>
    Private Sub PopulateTree(ByVal MyMemberCollection As QueryTableParserMembers, ByRef MyMdxTableCellMember As QueryTableParserMember, ByVal MyNodes As Windows.Forms.TreeNodeCollection)
        Dim MyNode As Windows.Forms.TreeNode
        For Each MyNode In MyNodes
            Dim bExpand As Boolean = False
            If Not MyNode.Tag Is Nothing Then
                Select Case MyNode.Tag.GetType() Is GetType(Server.Member)
                    Case True
                        Dim MyMember As Server.Member = MyNode.Tag
                        Dim a As Integer
                        For a = 0 To MyMemberCollection.Count - 1
                            If MyMember.UniqueName.Equals(MyMemberCollection(a).UniqueName) Then
                                bExpand = True
                                Exit For
                            End If
                        Next
                        If bExpand Then
                            bExpand = False
                            For a = 0 To MyMemberCollection.Count - 1
                                If Not MyMember.UniqueName.Equals(MyMemberCollection(a).UniqueName) AndAlso MyMemberCollection(a).LevelDepth > MyMember.LevelDepth Then
                                    bExpand = True
                                    Exit For
                                End If
                            Next
                        End If
                        If bExpand Then
                            If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then
                                MyNode.Nodes.Clear()
                                Me.AddMembers(MyNode)
                                If MyNode.GetNodeCount(False) > 0 Then
                                    If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then
                                        MyNode.Collapse()
                                    Else
                                        MyNode.Expand()
                                        Me.PopulateTree(MyMemberCollection, MyMdxTableCellMember, MyNode.Nodes)
                                    End If
                                End If
                            Else
                                If MyNode.IsExpanded Then
                                    Me.PopulateTree(MyMemberCollection, MyMdxTableCellMember, MyNode.Nodes)
                                End If
                            End If
                        End If
                End Select
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same recursive step, for collections of ADOMD members.
    ''' </summary>
    Private Sub PopulateTree(ByVal MyAdomdMembers As QueryAdomdCellMembers, ByRef MyMdxTableCellMember As Microsoft.AnalysisServices.AdomdClient.Member, ByVal MyNodes As Windows.Forms.TreeNodeCollection)
        Dim MyNode As Windows.Forms.TreeNode
        For Each MyNode In MyNodes
            Dim bExpand As Boolean = False
            If Not MyNode.Tag Is Nothing Then
                Select Case MyNode.Tag.GetType() Is GetType(Server.Member)
                    Case True
                        Dim MyMember As Server.Member = MyNode.Tag
                        Dim a As Integer
                        For a = 0 To MyAdomdMembers.Count - 1
                            If MyMember.UniqueName.Equals(MyAdomdMembers(a).UniqueName) Then
                                bExpand = True
                                Exit For
                            End If
                        Next
                        If bExpand Then
                            bExpand = False
                            For a = 0 To MyAdomdMembers.Count - 1
                                If Not MyMember.UniqueName.Equals(MyAdomdMembers(a).UniqueName) AndAlso MyAdomdMembers(a).LevelDepth > MyMember.LevelDepth Then
                                    bExpand = True
                                    Exit For
                                End If
                            Next
                        End If
                        If bExpand Then
                            If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then
                                MyNode.Nodes.Clear()
                                Me.AddMembers(MyNode)
                                If MyNode.GetNodeCount(False) > 0 Then
                                    If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = Me.DUMMY_NODE_CAPTION Then
                                        MyNode.Collapse()
                                    Else
                                        MyNode.Expand()
                                        Me.PopulateTree(MyAdomdMembers, MyMdxTableCellMember, MyNode.Nodes)
                                    End If
                                End If
                            Else
                                If MyNode.IsExpanded Then
                                    Me.PopulateTree(MyAdomdMembers, MyMdxTableCellMember, MyNode.Nodes)
                                End If
                            End If
                        End If
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Plain storage for callers.
    ''' </summary>
    Public Property MdxTableParserMember() As QueryContext.QueryTableParserMember
        Get
            Return Me.mvarMdxTableParserMember
        End Get
        Set(ByVal Value As QueryContext.QueryTableParserMember)
            Me.mvarMdxTableParserMember = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the list passed to InitailiseControlState(QueryTableParserMembers), or Nothing if
    ''' that overload was never called.
    ''' </summary>
    Public ReadOnly Property MdxTableParserMembers() As QueryContext.QueryTableParserMembers
        Get
            Return mvarMdxTableParserMembers
        End Get
    End Property


    Public ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property
    Public ReadOnly Property Level() As Server.Level
        Get
            Return mvarLevel
        End Get
    End Property
    ''' <summary>
    ''' Never returns Nothing: an unset value reads as an empty string and the field is updated.
    ''' Unlike MdxCommand, it keeps its trailing pipe.
    ''' </summary>
    Public ReadOnly Property WithMemberExpression() As String
        Get
            If mvarWithMemberExpression Is Nothing Then mvarWithMemberExpression = String.Empty
            Return mvarWithMemberExpression
        End Get
    End Property
    ''' <summary>
    ''' Nothing until OK succeeds at least once; after that it holds the ",|" form that OnButtonOk
    ''' produced, after OptimizeMdxCommand.
    ''' </summary>
    Public ReadOnly Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
    End Property
    ''' <summary>
    ''' Lets callers suspend OnTreeviewAfterCheck, for example while they set checks themselves.
    ''' Leaving it True turns off the copying of measure checks.
    ''' </summary>
    Public Property FirstPass() As Boolean
        Get
            Return mvarFirstPass
        End Get
        Set(ByVal Value As Boolean)
            mvarFirstPass = Value
        End Set
    End Property
#Region " Key control "
    ''' <summary>
    ''' Relies on KeyPreview, set by the constructor, to see keys pressed inside the tree. Enter
    ''' goes through the same checks as the OK button, so it can also leave the dialog open.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.OnButtonOk(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape Then
            Me.OnButtonCancel(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.F1 Then
            Me.OnButtonHelp(Nothing, EventArgs.Empty)
        End If
    End Sub
#End Region
#Region "Private classes "
    ''' <summary>
    ''' Measure list used by OnButtonOk that holds at most one entry per unique name.
    ''' </summary>
    Private Class InternalMeasures
        Inherits CollectionBase
        ''' <summary>
        ''' Appends only when no stored measure has the same unique name, compared exactly and
        ''' case-sensitively. Otherwise nothing is inserted, and the returned index comes from
        ''' List.IndexOf on the given object.
        ''' </summary>
        Public Function Add(ByVal MyCategory As Server.Measure) As Integer
            If Not CheckingExistingItem(MyCategory.UniqueName) Then
                Me.Insert(List.Count, MyCategory)
                Return List.Count - 1
            Else
                Return Me.IndexOf(MyCategory)
            End If
        End Function
        Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Server.Measure)
            List.Insert(MyIndex, MyCategory)
        End Sub
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Server.Measure
            Get
                Return List.Item(Index)
            End Get
        End Property
        ''' <summary>
        ''' Linear search by exact unique name; returns Nothing when the name is absent or the list
        ''' is empty.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Mykey As String) As Server.Measure
            Get
                If Count <= 0 Then Return Nothing
                Dim i As Integer
                For i = 0 To Count - 1
                    Dim MyMeasure As Server.Measure = Me.Item(i)
                    If MyMeasure.UniqueName().Equals(Mykey) Then
                        Return MyMeasure
                    End If
                Next
                Return Nothing
            End Get
        End Property
        Public Sub Remove(ByVal Category As Server.Measure)
            List.Remove(Category)
        End Sub
        Public Function Contains(ByVal Category As Server.Measure) As Boolean
            Return List.Contains(Category)
        End Function
        Public Function IndexOf(ByVal Category As Server.Measure) As Integer
            Return List.IndexOf(Category)
        End Function
        ''' <summary>
        ''' A linear scan, so each Add costs one pass over the list.
        ''' </summary>
        Private Function CheckingExistingItem(ByVal Key As String) As Boolean
            If Count <= 0 Then Return False
            Dim i As Integer
            For i = 0 To Count - 1
                Dim MyMeasure As Server.Measure = Me.Item(i)
                If MyMeasure.UniqueName().Equals(Key) Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class
#End Region
#Region " Set Buttons Image "
    ''' <summary>
    ''' Takes the button images from this form's ImageList16 by ImageIndex and the window icon from
    ''' the shared icon helper. Any exception leaves the remaining images and the icon unset.
    ''' </summary>
    Public Sub SetButtonIcons()
        Try
            Me.ButtonHelp.Image = Me.ImageList16.Images.Item(ImageIndex.Help16)
            Me.ButtonOk.Image = Me.ImageList16.Images.Item(ImageIndex.IconOk)
            Me.ButtonCancel.Image = Me.ImageList16.Images.Item(ImageIndex.IconCancel)
            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32()
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
End Namespace
