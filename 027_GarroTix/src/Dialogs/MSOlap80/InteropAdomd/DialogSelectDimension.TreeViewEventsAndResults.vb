' Handles the mouse, focus, expand and check events of the dimension-selection dialog's tree
' views, tab pages and radio buttons, and exposes what the user picked. A click in the dimensions
' tree stores the hit node in mvarSelectedNode and enables Next by the node's tag type; the tab
' handler later reads that same field to decide Next on the first page. Member nodes are filled on
' demand: a node whose only child is the DUMMY_NODE_CAPTION placeholder is cleared and passed to
' AddMembers just before it expands. Check and radio changes re-evaluate the Ok button through
' GetButtonStatus, and the radio handlers do nothing while mvarFirstPass is set.
#Region " Imports "

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Forms.FormBase

Imports GarroTix.Common

#End Region

Namespace Dialogs.MSOlap80.InteropAdomd

Partial Public Class DialogSelectDimension
    Inherits DialogPopupBaseNoTab

#Region " Declarations "

#End Region

#Region " Methods "

#Region " TreeViewDimension control related methods "

    ''' <summary>
    ''' Shows the ShortTooltip of a cube, dimension or hierarchy node under the cursor; any other
    ''' tag type gives an empty tooltip. The types are matched exactly with GetType, so a subclass
    ''' of these types would not match any case.
    ''' </summary>
    Private Sub TreeViewDimensions_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewDimensions.MouseMove

        Dim localToolTipText As String = String.Empty
        Dim currentNode As TreeNode = NodeHitTest(e.X, e.Y)
        ' Moving off a node, or over a node without a tag, clears the tooltip at once instead of
        ' leaving the previous text.
        If currentNode Is Nothing Then mvarDimensionsTooltip.ToolTipText = String.Empty : Exit Sub
        If currentNode.Tag Is Nothing Then mvarDimensionsTooltip.ToolTipText = String.Empty : Exit Sub
        Try
            Select Case True
                Case currentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube) : localToolTipText = DirectCast(currentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube).ShortTooltip
                Case currentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension) : localToolTipText = DirectCast(currentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).ShortTooltip
                Case currentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) : localToolTipText = DirectCast(currentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).ShortTooltip
            End Select
        Catch Ex As Exception
            ' Any failure while reading ShortTooltip falls back to no tooltip rather than breaking
            ' mouse tracking.
            localToolTipText = String.Empty
        End Try

        ' Assigning only on change stops every mouse move over the same node from resetting the
        ' tooltip.
        If localToolTipText <> mvarDimensionsTooltip.ToolTipText Then mvarDimensionsTooltip.ToolTipText = localToolTipText

    End Sub

    ''' <summary>
    ''' The previous highlight and the Next button are reset before hit testing, so a click on empty
    ''' space or an untagged node leaves nothing selected and Next disabled.
    ''' </summary>
    Private Sub TreeViewDimensions_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewDimensions.MouseDown

        Dim localNodeTag As Object
        Dim nodehit As TreeNode
        Dim localHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension

        '... clear the levelsview
        TreeViewControl.SelectedNode = Nothing

        '... clear the existing selected node
        If Not mvarSelectedNode Is Nothing Then
            ' Gives the previously chosen node the tree's own colours again before the reference
            ' is dropped.
            mvarSelectedNode.BackColor = TreeViewControl.BackColor
            mvarSelectedNode.ForeColor = TreeViewControl.ForeColor
            mvarSelectedNode = Nothing
        End If
        ' Next stays off unless one of the cases below turns it on, so clicking a cube node or any
        ' other tag type leaves it disabled.
        ButtonNext.Enabled = False

        nodehit = NodeHitTest(e.X, e.Y)

        If nodehit Is Nothing Then
            ' Repaints even on a miss so the cleared selection is shown.
            PaintSelectedNode(TreeViewDimensions)
            Exit Sub
        End If

        localNodeTag = nodehit.Tag
        If localNodeTag Is Nothing Then
            PaintSelectedNode(TreeViewDimensions)
            Exit Sub
        End If

        TreeViewControl.SelectedNode = nodehit
        ' mvarSelectedNode is stored for any tagged node, including cube nodes; the tab handler
        ' uses it later.
        mvarSelectedNode = nodehit
        PaintSelectedNode(TreeViewDimensions)

        Select Case True

            Case nodehit.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                '... a dimension without true hierarchies can go to the next stage
                localHeirarchy = nodehit.Tag
                ' The variable named localHeirarchy holds a Dimension taken from an Object tag by
                ' implicit conversion. A dimension whose HasTrueHierarchies is True keeps Next
                ' disabled, so one of its hierarchies must be chosen instead.
                ButtonNext.Enabled = Not localHeirarchy.HasTrueHierarchies

            Case nodehit.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                '... a hierarchy can always go to the next stage
                ButtonNext.Enabled = True

        End Select


    End Sub

    ''' <summary>
    ''' Repaints on focus changes so the stored node's highlight follows the tree's focus state.
    ''' </summary>
    Private Sub TreeViewDimensions_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewDimensions.GotFocus
        PaintSelectedNode(TreeViewDimensions)
    End Sub

    Private Sub TreeViewDimensions_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewDimensions.LostFocus
        PaintSelectedNode(TreeViewDimensions)
    End Sub

#End Region

#Region " Tab control related methods "

    ''' <summary>
    ''' Back and Next are reset first and then set per page. On page 0 Next depends only on whether
    ''' a node is stored, not on its type; pages 1 and 2 allow Back but never Next. An index outside
    ''' 0 to 2 leaves Back and Next disabled and Ok unchanged.
    ''' </summary>
    Private Sub OntabMainSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabMain.SelectionChanged

        ButtonBack.Enabled = False
        ButtonNext.Enabled = False

        Select Case tabMain.SelectedPageIndex

            Case 0
                ButtonNext.Enabled = Not (mvarSelectedNode Is Nothing)
                ButtonOk.Enabled = GetButtonStatus()

            Case 1
                ButtonBack.Enabled = True
                ButtonNext.Enabled = False
                ButtonOk.Enabled = GetButtonStatus()

            Case 2
                ButtonBack.Enabled = True
                ButtonNext.Enabled = False
                ButtonOk.Enabled = GetButtonStatus()

        End Select


    End Sub

#End Region

#Region " Treeview remembers members control related methods "

    ''' <summary>
    ''' Same tooltip logic as the dimensions tree, but for the members tree, also covering Level,
    ''' Member and Measure tags.
    ''' </summary>
    Private Sub TreeViewControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseMove

        Dim localToolTipText As String = String.Empty
        Dim currentNode As TreeNode = NodeMembersHitTest(e.X, e.Y)
        If currentNode Is Nothing Then mvarMembersTooltip.ToolTipText = String.Empty : Exit Sub
        If currentNode.Tag Is Nothing Then mvarMembersTooltip.ToolTipText = String.Empty : Exit Sub
        Try
            Select Case True
                Case currentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube) : localToolTipText = DirectCast(currentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube).ShortTooltip
                Case currentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension) : localToolTipText = DirectCast(currentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).ShortTooltip
                Case currentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) : localToolTipText = DirectCast(currentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).ShortTooltip
                Case currentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) : localToolTipText = DirectCast(currentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).ShortTooltip
                Case currentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) : localToolTipText = DirectCast(currentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).ShortTooltip
                Case currentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure) : localToolTipText = DirectCast(currentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).ShortTooltip
            End Select
        Catch Ex As Exception
            localToolTipText = String.Empty
        End Try

        If localToolTipText <> mvarMembersTooltip.ToolTipText Then mvarMembersTooltip.ToolTipText = localToolTipText

    End Sub

    ''' <summary>
    ''' If a node still has exactly one child with the placeholder caption after expanding, it is
    ''' collapsed again so an open placeholder is never left showing.
    ''' </summary>
    Private Sub TreeViewControl_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterExpand

        Dim localNode As TreeNode = e.Node

        '... check the state of the node
        If localNode Is Nothing Then Exit Sub
        If (localNode.GetNodeCount(False) = 1) AndAlso (localNode.Nodes(0).Text = DUMMY_NODE_CAPTION) Then
            localNode.Collapse()
        End If

    End Sub

    ''' <summary>
    ''' Populates member nodes lazily, only the first time they are expanded.
    ''' </summary>
    Private Sub TreeViewControl_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewControl.BeforeExpand

        Dim localNode As TreeNode = e.Node

        '... check the state of the node
        If localNode Is Nothing Then Exit Sub
        ' Nodes that are already filled are skipped: anything other than exactly one child
        ' captioned DUMMY_NODE_CAPTION. For example a node with three real children, or none,
        ' exits here, while a node holding just the placeholder goes on to be filled.
        If (localNode.GetNodeCount(False) <> 1) OrElse (localNode.Nodes(0).Text <> DUMMY_NODE_CAPTION) Then Exit Sub
        '... bail out so we only populate the nodes on demand

        '... we need to populate the node
        '... delete the node first

        localNode.Nodes.Clear()
        ' The placeholder was removed above, so AddMembers starts from an empty child collection.
        AddMembers(localNode)

    End Sub

    Private Sub OnTreeviewAfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterCheck
        ' Only mouse-driven check changes re-evaluate Ok; checks changed by code or keyboard leave
        ' its state as it is.
        If e.Action = TreeViewAction.ByMouse Then ButtonOk.Enabled = GetButtonStatus()
    End Sub

    ''' <summary>
    ''' GetNodeAt returns the node for the whole row, so the extra Bounds test limits hits to the
    ''' node's label rectangle; hovering over indentation or right of the text gives Nothing.
    ''' </summary>
    Private Function NodeLevelsHitTest(ByVal x As Integer, ByVal y As Integer) As TreeNode

        Dim newNode As TreeNode = TreeViewLevel.GetNodeAt(x, y)
        If Not newNode Is Nothing Then
            Dim pL As System.Drawing.Point
            pL.X = x
            pL.Y = y
            '... only send if we are at the nodes bounds
            Dim r As System.Drawing.Rectangle = newNode.Bounds
            If r.Contains(pL) Then Return newNode
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Tooltip logic for the levels tree, using the label-only hit test and accepting cube,
    ''' dimension, hierarchy and level tags.
    ''' </summary>
    Private Sub OnTreeViewLevelMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewLevel.MouseMove

        Dim localToolTipText As String = String.Empty
        Dim currentNode As TreeNode = NodeLevelsHitTest(e.X, e.Y)
        If currentNode Is Nothing Then mvarLevelsTooltip.ToolTipText = String.Empty : Exit Sub
        If currentNode.Tag Is Nothing Then mvarLevelsTooltip.ToolTipText = String.Empty : Exit Sub
        Try
            Select Case True
                Case currentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube) : localToolTipText = DirectCast(currentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube).ShortTooltip
                Case currentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension) : localToolTipText = DirectCast(currentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension).ShortTooltip
                Case currentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) : localToolTipText = DirectCast(currentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).ShortTooltip
                Case currentNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) : localToolTipText = DirectCast(currentNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).ShortTooltip
            End Select
        Catch Ex As Exception
            localToolTipText = String.Empty
        End Try

        If localToolTipText <> mvarLevelsTooltip.ToolTipText Then mvarLevelsTooltip.ToolTipText = localToolTipText

    End Sub

    Private Sub OnTreeViewLevelAfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewLevel.AfterCheck
        ' As in the members tree, only mouse clicks on a check box re-evaluate Ok.
        If e.Action = TreeViewAction.ByMouse Then ButtonOk.Enabled = GetButtonStatus()
    End Sub

#End Region

#End Region

#Region " Selected item from Rows/Columns "

    ''' <summary>
    ''' Heirarchy, MdxCommand and Cube just return their backing fields, which are set elsewhere in
    ''' the class.
    ''' </summary>
    Public ReadOnly Property Heirarchy() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Get
            Return mvarHeirarchy
        End Get
    End Property

    Public ReadOnly Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
    End Property

    ''' <summary>
    ''' Maps the checked axis radio button to the enum, testing Rows, then Columns, then Filter in
    ''' that order. With none checked it returns Nothing, which is the type's default value.
    ''' </summary>
    Public ReadOnly Property TableAxisIndex() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum
        Get
            Select Case True

                Case RadioButtonRows.Checked : Return GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.Rows
                Case RadioButtonColumn.Checked : Return GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.Columns
                Case RadioButtonFilter.Checked : Return GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableAxisIndexEnum.Filter
            End Select
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Cube() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        Get
            Return mvarCube
        End Get
    End Property

#End Region

#Region " Filter related methods "

    Private Sub RadioButtonRows_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonRows.CheckedChanged

        ' During set-up (mvarFirstPass) radio changes are ignored, so Ok and the level choice are
        ' not recalculated while initial values are applied.
        If mvarFirstPass Then Exit Sub
        ' Choosing Rows re-enables the level option that choosing Filter disables.
        If RadioButtonRows.Checked Then RadioButtonLevel.Enabled = True
        ButtonOk.Enabled = GetButtonStatus()

    End Sub

    Private Sub RadioButtonColumn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonColumn.CheckedChanged

        If mvarFirstPass Then Exit Sub
        If RadioButtonColumn.Checked Then RadioButtonLevel.Enabled = True
        ButtonOk.Enabled = GetButtonStatus()

    End Sub

    Private Sub RadioButtonFilter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonFilter.CheckedChanged

        If mvarFirstPass Then Exit Sub
        ' A filter can only be built from members, so Member is forced and Level disabled. Setting
        ' RadioButtonMember.Checked raises its own CheckedChanged, which calls GetButtonStatus as
        ' well.
        If RadioButtonFilter.Checked Then
            RadioButtonMember.Checked = True
            RadioButtonLevel.Enabled = False
        End If

        ButtonOk.Enabled = GetButtonStatus()

    End Sub

    Private Sub RadioButtonLevel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonLevel.CheckedChanged

        If mvarFirstPass Then Exit Sub
        ButtonOk.Enabled = GetButtonStatus()

    End Sub

    ''' <summary>
    ''' Switching between level and member mode only needs Ok re-evaluated; the axis handlers deal
    ''' with enabling Level.
    ''' </summary>
    Private Sub RadioButtonMember_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonMember.CheckedChanged

        If mvarFirstPass Then Exit Sub
        ButtonOk.Enabled = GetButtonStatus()

    End Sub

#End Region

#Region " Form related methods "

    ''' <summary>
    ''' Keyboard shortcuts call the button handlers directly with a Nothing sender and empty
    ''' arguments.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter is ignored while Ok is disabled, so the keyboard cannot accept an
                ' incomplete selection.
                If ButtonOk.Enabled = False Then Exit Sub
                OnButtonOkClick(Nothing, EventArgs.Empty)
            Case Keys.Escape : OnButtonCancelClick(Nothing, EventArgs.Empty)
            Case Keys.F1 : OnButtonHelpClick(Nothing, EventArgs.Empty)
        End Select
    End Sub

#End Region

End Class

End Namespace
