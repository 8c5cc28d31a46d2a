' Shows the members of a hierarchy's first level in a tree, loads child members only when a node
' is expanded, and hands back the member the user accepts. InitailiseControlState fills the root
' nodes, and each member that reports children gets one child carrying the dummy caption so the
' tree draws an expand glyph. BeforeExpand swaps that child for real members through AddMembers,
' and AddCascadeMembers flattens placeholder members into their parent. When a level or member has
' at least the server's large-level threshold of elements, a warning dialog lets the user narrow
' the set before loading. A mouse down records the node and enables OK, OK or Enter copies its
' Member tag into the Member property, and Cancel or Escape clears it.
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogPopupHeirarchyMembers
    Inherits GarroTix.Forms.FormBase.DialogPopupBaseNoTab

#Region " Variables "
    ''' <summary>
    ''' Hierarchy whose first level supplies the root nodes; set once by the constructor.
    ''' </summary>
    Private mvarHeirarchy As Heirarchy
    ''' <summary>
    ''' Node picked by the last mouse down on a tagged node's label, else Nothing; OK reads it.
    ''' </summary>
    Private mvarSelectedNode As TreeNode
    ''' <summary>
    ''' Result exposed by the Member property: set only when OK finds a Member-tagged node, cleared
    ''' by Cancel.
    ''' </summary>
    Private mvarMember As Member
    ''' <summary>
    ''' First level of the hierarchy, set by InitailiseControlState.
    ''' </summary>
    Private mvarLevel As Level
    ''' <summary>
    ''' Caption of placeholder child nodes. The expand handlers treat a node as not yet loaded when
    ''' its single child has exactly this text, so a real member with this caption would be mistaken
    ''' for a placeholder.
    ''' </summary>
    Private Const DUMMY_NODE_CAPTION As String = "_Dummy_node_"
    ''' <summary>
    ''' Tooltip tied to the tree's window; MouseMove changes its text as the pointer moves between
    ''' nodes.
    ''' </summary>
    Private mvarMembersTooltip As Tooltips
#End Region

#Region " Constructors "
    Public Sub New(ByRef myHeirarchy As Heirarchy)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        mvarHeirarchy = myHeirarchy
        mvarSelectedNode = Nothing

        ' Needs TreeViewControl's handle, so it must run after InitializeComponent has created the
        ' tree.
        mvarMembersTooltip = New Tooltips(TreeViewControl.Handle.ToInt32, "", False)

        ' With KeyPreview on, the form's KeyDown sees Enter and Escape before the focused control,
        ' so OnMeKeyDown can act as OK and Cancel.
        Me.KeyPreview = True

    End Sub
#End Region

#Region " Properties "
    Public ReadOnly Property Member() As Member
        Get
            Return mvarMember
        End Get
    End Property
#End Region

#Region " Events "
#Region " Button Events "
    ''' <summary>
    ''' Clears any earlier result so a caller reading Member after Cancel gets Nothing; Hide keeps
    ''' the form alive so its properties stay readable.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs)
        mvarMember = Nothing
        mvarDialogOk = False
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' Accepts only a node whose tag is exactly of type Member; otherwise it returns and the dialog
    ''' stays open. The empty Catch also leaves the dialog open on any error.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)
        Try
            If mvarSelectedNode Is Nothing Then Return
            If mvarSelectedNode.Tag Is Nothing Then Return

            If mvarSelectedNode.Tag.GetType IsNot GetType(Member) Then Return

            mvarMember = mvarSelectedNode.Tag
            mvarDialogOk = True
            Me.Hide()
        Catch Excp As Exception
        End Try
    End Sub
#End Region
#End Region

#Region " Methods "
    ''' <summary>
    ''' The tree is not filled in the constructor, so this must be called before the dialog is
    ''' shown. Caption and icon failures are swallowed by the Try so the tree is still populated.
    ''' </summary>
    Public Sub InitailiseControlState()
        Try
            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT

            ButtonHelp.Image = Me.ImageList16.Images(167)
            ButtonOk.Image = Me.ImageList16.Images(168)
            ButtonCancel.Image = Me.ImageList16.Images(169)

            Me.Icon = GarroTix.Controls.MSOlap80.AdomdControlBase.CubePlayerIcon.GetCubePlayerIcon32
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_POPUP_HEIRARCHY_MEMBERS_CAPTION
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_POPUP_HEIRARCHY_MEMBERS_TITLE
        Catch Excp As Exception
        End Try

        ' With no hierarchy, no levels or zero levels, the tree is left empty.
        If mvarHeirarchy Is Nothing Then Exit Sub
        If mvarHeirarchy.Levels Is Nothing Then Exit Sub
        If mvarHeirarchy.Levels.Count <= 0 Then Exit Sub

        mvarLevel = mvarHeirarchy.Levels(0)
        If mvarLevel Is Nothing Then Exit Sub
        ' A measure level yields no member nodes.
        If mvarLevel.IsMeasureLevel Then Exit Sub

        '-------------------------------------------------------------------------------
        ' Check if the Level has a Cardinality greater than the Large number of 
        ' elements threshold, if this is the case than we must display the 
        ' 'Select Members Warning' dialog
        '-------------------------------------------------------------------------------
        Dim mbrs As Members
        ' Uses >=, so a level whose cardinality equals the threshold still prompts: with a
        ' threshold of 1000, a level of 1000 members shows the warning and one of 999 loads
        ' directly. If the user does not confirm, mbrs is Nothing and the tree stays empty.
        If mvarLevel.Cardinality >= mvarLevel.Server.LargeLevelTreshold Then
            mbrs = SelectLevelMembers(mvarLevel)
        Else
            mbrs = mvarLevel.AdomdMembers
        End If

        '-------------------------------------------------------------------------------
        ' Here we populate the TreeView of heirarchy members
        '-------------------------------------------------------------------------------
        Dim mvarTN As TreeNode
        ' This local shadows the field of the same name, so filling the tree never changes the
        ' dialog's result.
        Dim mvarMember As Member
        Dim mvarDummyNode As TreeNode
        ' Suppresses repainting while possibly many nodes are added; EndUpdate below must always
        ' be reached to redraw the tree.
        TreeViewControl.BeginUpdate()

        If Not mbrs Is Nothing Then
            If mbrs.Count > 0 Then
                For Each mvarMember In mbrs
                    ' Members with an empty MemberExpression get image 33 and the rest get 34;
                    ' AddMembers and AddCascadeMembers apply the same rule.
                    If mvarMember.MemberExpression = "" Then
                        mvarTN = New TreeNode(mvarMember.MemberCaption, 33, 33)
                    Else
                        mvarTN = New TreeNode(mvarMember.MemberCaption, 34, 34)

                    End If
                    mvarTN.Tag = mvarMember

                    TreeViewControl.Nodes.Add(mvarTN)
                    ' The placeholder only gives the node an expand glyph without fetching
                    ' children; BeforeExpand replaces it with the real ones.
                    If mvarMember.MemberChildrenCardinality > 0 Then
                        mvarDummyNode = New TreeNode(DUMMY_NODE_CAPTION)
                        mvarTN.Nodes.Add(mvarDummyNode)
                    End If
                Next
            End If
        End If

        TreeViewControl.EndUpdate()
    End Sub

    ''' <summary>
    ''' Shows the warning dialog modally for a level and returns the members it produced, or Nothing
    ''' when the user did not confirm. The dialog is closed and disposed before returning, so only
    ''' its Members reference is kept.
    ''' </summary>
    Private Function SelectLevelMembers(ByRef StartLevel As Level) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
        Dim mvarDiagWarning As DialogSelectMembersWarning
        Dim mvarLevelMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
        mvarLevelMembers = Nothing

        mvarDiagWarning = New DialogSelectMembersWarning(StartLevel, "")
        mvarDiagWarning.ImageList16 = ImageList16
        mvarDiagWarning.ImageList16Olap = ImageList16Olap
        mvarDiagWarning.SetButtonIcons()
        mvarDiagWarning.ShowDialog(Me)
        If mvarDiagWarning.DialogOk Then mvarLevelMembers = mvarDiagWarning.Members
        mvarDiagWarning.Close()
        mvarDiagWarning.Dispose()
        mvarDiagWarning = Nothing

        Return mvarLevelMembers

    End Function

    ''' <summary>
    ''' Same as SelectLevelMembers, but the warning dialog is built for one member's children.
    ''' </summary>
    Private Function SelectChildMembers(ByRef StartMember As Member) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
        Dim mvarDiagWarning As DialogSelectMembersWarning
        Dim mvarMembers As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
        mvarMembers = Nothing

        mvarDiagWarning = New DialogSelectMembersWarning(StartMember, "")
        mvarDiagWarning.ImageList16 = ImageList16
        mvarDiagWarning.ImageList16Olap = ImageList16Olap
        mvarDiagWarning.SetButtonIcons()
        mvarDiagWarning.ShowDialog(Me)
        If mvarDiagWarning.DialogOk Then mvarMembers = mvarDiagWarning.Members
        mvarDiagWarning.Close()
        mvarDiagWarning.Dispose()
        mvarDiagWarning = Nothing

        Return mvarMembers

    End Function
#End Region

#Region " TreeView Control Events "
    ''' <summary>
    ''' GetNodeAt matches anywhere on a node's row, but Bounds covers only its label, so clicks on
    ''' indentation, the expand glyph or blank space beside a label count as no hit.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As TreeNode
        Dim mvarHitNode As TreeNode
        Dim mvarBnds As Rectangle
        Dim mvarPoint As Point

        mvarHitNode = TreeViewControl.GetNodeAt(x, y)
        If mvarHitNode IsNot Nothing Then
            mvarPoint = New Point
            mvarPoint.X = x
            mvarPoint.Y = y
            mvarBnds = mvarHitNode.Bounds
            If mvarBnds.Contains(mvarPoint) Then Return mvarHitNode
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Each mouse down first clears the selection and disables OK; only a hit on a tagged node's
    ''' label selects it again. Placeholder nodes carry no tag, so they can never be selected.
    ''' </summary>
    Private Sub TreeViewControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseDown
        Dim mvarHitNode As TreeNode
        Dim mvarTag As Object

        ButtonOk.Enabled = False
        mvarSelectedNode = Nothing
        TreeViewControl.SelectedNode = Nothing

        mvarHitNode = NodeHitTest(e.X, e.Y)

        If mvarHitNode Is Nothing Then
        Else
            If mvarHitNode.Tag Is Nothing Then
                Return
            End If
            mvarTag = mvarHitNode.Tag

            TreeViewControl.SelectedNode = mvarHitNode
            mvarSelectedNode = mvarHitNode
            ButtonOk.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Clears the tip over blank space or untagged nodes, and shows ShortTooltip over a node tagged
    ''' exactly with Member.
    ''' </summary>
    Private Sub TreeViewControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseMove
        Dim mvarTipMsg As String = String.Empty

        Dim mvarHitNode As TreeNode = NodeHitTest(e.X, e.Y)

        If mvarHitNode Is Nothing Then
            mvarMembersTooltip.ToolTipText = String.Empty
            Return
        End If
        If mvarHitNode.Tag Is Nothing Then
            mvarMembersTooltip.ToolTipText = String.Empty
            Return
        End If

        Try
            Dim mvarDummy As Boolean = True
            ' Comparing True with the type test means only a tag of exact type Member yields a
            ' tip; any other tag leaves the text empty.
            If mvarDummy = (mvarHitNode.Tag.GetType Is GetType(Member)) Then
                mvarTipMsg = DirectCast(mvarHitNode.Tag, Member).ShortTooltip
            End If
        Catch Excp As Exception
            mvarTipMsg = String.Empty
        End Try

        ' Skips the assignment while the pointer stays over the same node, so the tooltip is not
        ' reset on every move.
        If mvarTipMsg = mvarMembersTooltip.ToolTipText Then Exit Sub
        mvarMembersTooltip.ToolTipText = mvarTipMsg
    End Sub

    ''' <summary>
    ''' If a node still holds only the placeholder after expanding, because AddMembers found nothing
    ''' and put it back, it is collapsed again. The glyph stays, so a later expand tries the load
    ''' once more and may prompt again.
    ''' </summary>
    Private Sub TreeViewControl_AfterExpand(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TreeViewControl.AfterExpand
        Dim mvarParentNode As TreeNode = e.Node
        If mvarParentNode Is Nothing Then Exit Sub

        If ((mvarParentNode.GetNodeCount(False) = 1) AndAlso (mvarParentNode.Nodes.Item(0).Text = DUMMY_NODE_CAPTION)) Then
            mvarParentNode.Collapse()
        End If
    End Sub

    ''' <summary>
    ''' Loads children only while the node's sole child is the placeholder; once real children
    ''' exist, expanding just shows them.
    ''' </summary>
    Private Sub TreeViewControl_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles TreeViewControl.BeforeExpand
        Dim mvarParentNode As TreeNode = e.Node
        If mvarParentNode Is Nothing Then Exit Sub
        If (((mvarParentNode.GetNodeCount(False) <> 1)) Or (mvarParentNode.Nodes.Item(0).Text <> DUMMY_NODE_CAPTION)) Then
            Exit Sub
        End If

        mvarParentNode.Nodes.Clear()
        AddMembers(mvarParentNode)
    End Sub

    ''' <summary>
    ''' Chooses the loader by the exact type of the node's tag: a Level loads that level's members
    ''' and a Member loads its children. Any other tag adds nothing, and a placeholder is put back.
    ''' </summary>
    Private Sub AddMembers(ByVal ParentNode As TreeNode)
        If ParentNode Is Nothing Then Return
        If ParentNode.Tag Is Nothing Then Return

        Me.Cursor = Cursors.WaitCursor

        Select Case True
            Case (GetType(Level) Is ParentNode.Tag.GetType)
                Dim mvarLevel As Level = ParentNode.Tag

                '-------------------------------------------------------------------------------
                ' Check if the Level has a Cardinality greater than the Large number of 
                ' elements threshold, if this is the case than we must display the 
                ' 'Select Members Warning' dialog
                '-------------------------------------------------------------------------------
                Dim mvarMembers As Members
                If mvarLevel.Cardinality >= mvarLevel.Server.LargeLevelTreshold Then
                    mvarMembers = SelectLevelMembers(mvarLevel)
                Else
                    mvarMembers = mvarLevel.AdomdMembers
                End If

                '-------------------------------------------------------------------------------
                ' Here we populate the TreeView of Dimension/Heirarchy Members
                '-------------------------------------------------------------------------------
                Dim mvarTN As TreeNode
                Dim mvarMember As Member
                Dim mvarDummyNode As TreeNode
                TreeViewControl.BeginUpdate()

                If Not mvarMembers Is Nothing Then
                    If mvarMembers.Count > 0 Then
                        For Each mvarMember In mvarMembers
                            If mvarMember.MemberExpression = "" Then
                                mvarTN = New TreeNode(mvarMember.MemberCaption, 33, 33)
                            Else
                                mvarTN = New TreeNode(mvarMember.MemberCaption, 34, 34)

                            End If
                            mvarTN.Tag = mvarMember

                            ParentNode.Nodes.Add(mvarTN)
                            If mvarMember.MemberChildrenCardinality > 0 Then
                                mvarDummyNode = New TreeNode(DUMMY_NODE_CAPTION)
                                mvarTN.Nodes.Add(mvarDummyNode)
                            End If
                        Next
                    End If
                End If

                TreeViewControl.EndUpdate()
            Case (GetType(Member) Is ParentNode.Tag.GetType)
                Dim mvarLevel As Member = ParentNode.Tag
                '-------------------------------------------------------------------------------
                ' Check if the Member has a child Cardinality greater than the Large number of 
                ' elements threshold, if this is the case than we must display the 
                ' 'Select Members Warning' dialog
                '-------------------------------------------------------------------------------
                Dim mvarMembers As Members
                ' A member prompts only when both MemberChildrenCardinality and TrueChildCount
                ' exceed the threshold. With a threshold of 1000, a cardinality of 5000 and a
                ' TrueChildCount of 200 loads all 200 directly. The tests are strict, so exactly
                ' 1000 children load without a prompt, unlike the >= used for levels.
                If (mvarLevel.MemberChildrenCardinality > mvarLevel.Server.LargeLevelTreshold) Then
                    If (mvarLevel.TrueChildCount > mvarLevel.Server.LargeLevelTreshold) Then
                        mvarMembers = SelectChildMembers(mvarLevel)
                    Else
                        mvarMembers = mvarLevel.AdomdChildren
                    End If
                Else
                    mvarMembers = mvarLevel.AdomdChildren
                End If

                '-------------------------------------------------------------------------------
                ' Here we populate the TreeView of Dimension/Heirarchy Members
                '-------------------------------------------------------------------------------
                Dim mvarTN As TreeNode
                Dim mvarMember As Member
                Dim mvarDummyNode As TreeNode
                TreeViewControl.BeginUpdate()

                If Not mvarMembers Is Nothing Then
                    If mvarMembers.Count > 0 Then
                        For Each mvarMember In mvarMembers
                            ' Placeholder members get no node of their own; their children are
                            ' added straight under ParentNode.
                            If mvarMember.MemberIsPlaceholder Then
                                AddCascadeMembers(mvarMember, ParentNode)
                            Else
                                If mvarMember.MemberExpression = "" Then
                                    mvarTN = New TreeNode(mvarMember.MemberCaption, 33, 33)
                                Else
                                    mvarTN = New TreeNode(mvarMember.MemberCaption, 34, 34)

                                End If
                                mvarTN.Tag = mvarMember

                                ParentNode.Nodes.Add(mvarTN)
                                If mvarMember.MemberChildrenCardinality > 0 Then
                                    mvarDummyNode = New TreeNode(DUMMY_NODE_CAPTION)
                                    mvarTN.Nodes.Add(mvarDummyNode)
                                End If
                            End If
                        Next
                    End If
                End If

                TreeViewControl.EndUpdate()
        End Select
        ' When nothing was added, from an empty result or an unconfirmed warning, the placeholder
        ' is restored so AfterExpand collapses the node and a later expand retries.
        If ParentNode.GetNodeCount(False) = 0 Then
            Dim mvarDummyNode As TreeNode
            mvarDummyNode = New TreeNode(DUMMY_NODE_CAPTION)
            ParentNode.Nodes.Add(mvarDummyNode)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Recurses through placeholder members, so a chain of any depth ends as real members all added
    ''' under MyParentNode. It has no BeginUpdate of its own and, when called from AddMembers, runs
    ''' inside that method's update block. Its closing line resets the cursor to Default before
    ''' AddMembers has finished its loop.
    ''' </summary>
    Private Sub AddCascadeMembers(ByRef MyParentMember As Member, ByRef MyParentNode As TreeNode)
        Me.Cursor = Cursors.WaitCursor

        Dim mvarMember As Member
        Dim mvarMembers As Members

        If (MyParentMember.MemberChildrenCardinality > MyParentMember.Server.LargeLevelTreshold) Then
            If (MyParentMember.TrueChildCount > MyParentMember.Server.LargeLevelTreshold) Then
                ' Same two-step threshold test as for members in AddMembers: a prompt appears only
                ' when both counts exceed it.
                mvarMembers = SelectChildMembers(MyParentMember)
            Else
                mvarMembers = MyParentMember.AdomdChildren
            End If
        Else
            mvarMembers = MyParentMember.AdomdChildren
        End If

        '-------------------------------------------------------------------------------
        ' Here we populate the TreeView of Dimension/Heirarchy Members
        '-------------------------------------------------------------------------------
        Dim mvarTN As TreeNode
        Dim mvarDummyNode As TreeNode
        If Not mvarMembers Is Nothing Then
            If mvarMembers.Count > 0 Then
                For Each mvarMember In mvarMembers
                    If mvarMember.MemberIsPlaceholder Then
                        AddCascadeMembers(mvarMember, MyParentNode)
                    Else
                        If mvarMember.MemberExpression = "" Then
                            mvarTN = New TreeNode(mvarMember.MemberCaption, 33, 33)
                        Else
                            mvarTN = New TreeNode(mvarMember.MemberCaption, 34, 34)
                        End If
                        mvarTN.Tag = mvarMember

                        MyParentNode.Nodes.Add(mvarTN)
                        If mvarMember.MemberChildrenCardinality > 0 Then
                            mvarDummyNode = New TreeNode(DUMMY_NODE_CAPTION)
                            mvarTN.Nodes.Add(mvarDummyNode)
                        End If
                    End If
                Next
            End If
        End If

        Me.Cursor = Cursors.Default
    End Sub
#End Region

#Region " Form Events "
    ''' <summary>
    ''' Enter acts as OK and Escape as Cancel. Enter with no Member node selected does nothing,
    ''' because OnButtonOkClick returns early.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            OnButtonOkClick(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape Then
            OnButtonCancelClick(Nothing, EventArgs.Empty)
        Else
        End If
    End Sub
#End Region

End Class
End Namespace
