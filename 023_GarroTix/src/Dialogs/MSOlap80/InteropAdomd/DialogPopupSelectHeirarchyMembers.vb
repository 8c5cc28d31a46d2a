' Shows the members of a hierarchy's first level as a checkable tree and turns the checked members
' into a brace-wrapped, line-separated list that MdxCommand exposes. InitailiseControlState must
' run after construction to set the captions and fill the root nodes. Children load lazily: a
' member that has children first gets one placeholder child, and BeforeExpand replaces it with
' real nodes through AddMembers and AddCascadeMembers. When a list reaches the server's
' large-level threshold, a modal warning dialog lets the user choose its members instead. OK walks
' the loaded nodes, builds the string and hides the form; Cancel only hides it, and mvarDialogOk
' records which one happened.
Imports GarroTix.Controls.MSOlap80.AdomdControlBase


Namespace Dialogs.MSOlap80.InteropAdomd
Public Class DialogPopupSelectHeirarchyMembers

#Region " Class Data "

    Private mvarHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
    Private mvarLevel As Connectors.MSOlap80.AdomdInterop.Server.Level
    Private mvarMdxCommand As String
    ''' <summary>
    ''' Text of the single placeholder child that marks a node whose children have not been loaded
    ''' yet; the code recognises a node as a placeholder only by comparing its text with this value.
    ''' </summary>
    Private Const DUMMY_NODE_CAPTION As String = "_Dummy_node_"
    ''' <summary>
    ''' Bound to the tree control's handle; the mouse-move handler updates its text as the pointer
    ''' moves over member labels.
    ''' </summary>
    Private mvarMembersTooltip As GarroTix.Common.Tooltips

#End Region

#Region " Class Construction / Destruction "

    Public Sub New(ByRef myHeirarchy As Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
        MyBase.new()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        mvarHeirarchy = myHeirarchy
        ' Starts empty so that MdxCommand returns an empty string until OK succeeds.
        mvarMdxCommand = String.Empty
        mvarMembersTooltip = New GarroTix.Common.Tooltips(TreeViewControl.Handle.ToInt32, "", False)
        ' Lets the form see Enter and Escape before the focused tree does, so OnMeKeyDown can act
        ' as the OK and Cancel buttons.
        Me.KeyPreview = True
    End Sub

#End Region

#Region " Public Class Functions / Methods "

    ''' <summary>
    ''' Holds the result of the last successful OK, for example "{" CrLf "A," CrLf "B" CrLf "}" for
    ''' two checked members A and B. Cancel does not clear it, so a value from an earlier OK
    ''' survives a later Cancel.
    ''' </summary>
    Public ReadOnly Property MdxCommand() As String
        Get
            Return mvarMdxCommand
        End Get
    End Property

#End Region

#Region " Class Functions / Methods "

    ''' <summary>
    ''' Records a negative result and hides the form without disposing it, so the caller can still
    ''' read the state afterwards.
    ''' </summary>
    Protected Overrides Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        mvarDialogOk = False
        Me.Hide()
    End Sub

    Protected Overrides Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Rebuilds the string from scratch on each click. When nothing usable is checked, the form
    ''' stays open. Any exception is caught and ignored, which also leaves the form open and
    ''' mvarDialogOk unchanged.
    ''' </summary>
    Protected Overrides Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
        Try

            mvarMdxCommand = String.Empty

            ' Each checked node adds its member's unique name followed by "|". A node counts only
            ' when its Tag is exactly of type Member, so placeholder nodes, which have no Tag,
            ' never contribute.
            If TreeViewControl.GetNodeCount(False) > 0 Then
                For Each TreeNodeTmp As System.Windows.Forms.TreeNode In TreeViewControl.Nodes
                    If TreeNodeTmp.Checked Then
                        If TreeNodeTmp.Tag IsNot Nothing Then
                            If True = (TreeNodeTmp.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)) Then
                                Dim MemberTmp As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = DirectCast(TreeNodeTmp.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                                mvarMdxCommand += MemberTmp.UniqueName & "|"
                            End If
                        End If
                    End If

                    ' Only subtrees that have already been loaded are searched; a node whose only
                    ' child is the placeholder cannot hold checked descendants.
                    If TreeNodeTmp.GetNodeCount(False) > 0 Then
                        If TreeNodeTmp.GetNodeCount(False) = 1 AndAlso TreeNodeTmp.Nodes(0).Text = DUMMY_NODE_CAPTION Then
                            'skip
                        Else
                            'Rekurzív módon ellenõrizük a teljes node-szerkezetet
                            CheckNodeSelected(TreeNodeTmp.Nodes)
                        End If
                    End If
                Next
            End If

            ' Reached when no checked member was found; the method returns before hiding, so the
            ' user can correct the selection.
            If mvarMdxCommand.Equals(String.Empty) Then
                MessageBox.Show("Atleast 1 member should be selected", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Every name was appended with a trailing "|", so this branch runs whenever the string
            ' is non-empty. For "A|B|" it strips the last bar to give "A|B", then inserts commas
            ' to give "A,|B". A single member "A|" becomes just "A".
            If Microsoft.VisualBasic.Right(mvarMdxCommand, 1).Equals("|") Then
                mvarMdxCommand = Mid(mvarMdxCommand, 1, mvarMdxCommand.Length - 1)
                mvarMdxCommand = Replace(mvarMdxCommand, "|", ",|")
            End If

            ' The bars added here become line breaks in OptimizeMdxCommand: "{|A,|B|}" turns into
            ' "{", "A,", "B" and "}" on separate lines.
            mvarMdxCommand = "{|" & mvarMdxCommand
            mvarMdxCommand += "|}"

            mvarMdxCommand = OptimizeMdxCommand(mvarMdxCommand)

            ' The flag is set only after the string is final, so a caller that sees a positive
            ' result always finds a non-empty MdxCommand.
            mvarDialogOk = True

            Me.Hide()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Must be called once before the dialog is shown. It does not clear the tree, so a second call
    ''' adds the root members again. Failures while setting texts and icons are ignored, and the
    ''' tree is still filled afterwards.
    ''' </summary>
    Public Sub InitailiseControlState()

        Try

            ButtonCancel.Text = My.Resources.CubePlayerLocalization.ELEMENT_CANCEL
            ButtonHelp.Text = My.Resources.CubePlayerLocalization.ELEMENT_HELP
            ButtonOk.Text = My.Resources.CubePlayerLocalization.ELEMENT_ACCEPT


            ButtonHelp.Image = ImageList16.Images(167)
            ButtonOk.Image = ImageList16.Images(168)
            ButtonCancel.Image = ImageList16.Images(169)

            Me.Icon = CubePlayerIcon.GetCubePlayerIcon32()
            Me.Text = My.Resources.CubePlayerLocalization.DIALOG_SELECT_MEMBERS_CAPTION
            PanelTop.PanelText = My.Resources.CubePlayerLocalization.DIALOG_SELECT_MEMBERS_TITLE

        Catch ex As Exception
        End Try


        ' Each guard below simply leaves the tree empty: no hierarchy, no levels, a missing first
        ' level, or a measure level.
        If (mvarHeirarchy Is Nothing) Then
            Exit Sub
        End If

        If (mvarHeirarchy.Levels Is Nothing) Then
            Exit Sub
        End If

        If (mvarHeirarchy.Levels.Count <= 0) Then
            Exit Sub
        End If

        ' Only the first level supplies the roots; deeper members appear when their nodes are
        ' expanded.
        mvarLevel = mvarHeirarchy.Levels(0)

        If (mvarLevel Is Nothing) Then
            Exit Sub
        End If

        If (mvarLevel.IsMeasureLevel = True) Then
            Exit Sub
        End If

        Dim MemberListTemp As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members

        ' At or above the threshold, the user picks members in the warning dialog. If that dialog
        ' is not accepted, MemberListTemp is Nothing and no root nodes are added.
        If mvarLevel.Cardinality >= mvarLevel.Server.LargeLevelTreshold Then
            MemberListTemp = SelectLevelMembers(mvarLevel)
        Else
            MemberListTemp = mvarLevel.AdomdMembers
        End If

        TreeViewControl.BeginUpdate()

        If MemberListTemp IsNot Nothing Then
            If MemberListTemp.Count > 0 Then
                For Each ElementTemp As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member In MemberListTemp
                    Dim TreeNodeTmp As System.Windows.Forms.TreeNode
                    ' Image 33 is used for members with an empty MemberExpression, image 34 for
                    ' all others; the same rule is repeated wherever member nodes are created.
                    If ElementTemp.MemberExpression = "" Then
                        TreeNodeTmp = New System.Windows.Forms.TreeNode(ElementTemp.MemberCaption, 33, 33)
                    Else
                        TreeNodeTmp = New System.Windows.Forms.TreeNode(ElementTemp.MemberCaption, 34, 34)
                    End If

                    TreeNodeTmp.Tag = ElementTemp

                    TreeViewControl.Nodes.Add(TreeNodeTmp)

                    ' The placeholder gives the node an expand button without fetching its
                    ' children; BeforeExpand swaps it for the real ones.
                    If ElementTemp.MemberChildrenCardinality > 0 Then
                        Dim TreeNodeDummy As New System.Windows.Forms.TreeNode(DUMMY_NODE_CAPTION)
                        TreeNodeTmp.Nodes.Add(TreeNodeDummy)
                    End If
                Next

            End If
        End If

        TreeViewControl.EndUpdate()

    End Sub

    ''' <summary>
    ''' Shows the modal warning dialog for a large level, sharing this form's image lists with it.
    ''' It returns that dialog's member list only when the dialog was accepted, and Nothing
    ''' otherwise.
    ''' </summary>
    Private Function SelectLevelMembers(ByRef StartLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
        SelectLevelMembers = Nothing

        Dim DialogSelectMembersWarningInstance As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembersWarning(StartLevel, "")
        DialogSelectMembersWarningInstance.ImageList16 = Me.ImageList16
        DialogSelectMembersWarningInstance.ImageList16Olap = Me.ImageList16Olap
        DialogSelectMembersWarningInstance.SetButtonIcons()
        DialogSelectMembersWarningInstance.ShowDialog(Me)
        If DialogSelectMembersWarningInstance.DialogOk Then
            SelectLevelMembers = DialogSelectMembersWarningInstance.Members
        End If
        ' The warning dialog is closed and disposed here; the returned list is read before this
        ' point.
        DialogSelectMembersWarningInstance.Close()
        DialogSelectMembersWarningInstance.Dispose()
        DialogSelectMembersWarningInstance = Nothing

    End Function

    ''' <summary>
    ''' Same flow as SelectLevelMembers, but the warning dialog starts from a member instead of a
    ''' level, so it covers that member's children.
    ''' </summary>
    Private Function SelectChildMembers(ByRef StartMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
        SelectChildMembers = Nothing

        Dim DialogSelectMembersWarningInstance As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogSelectMembersWarning(StartMember, "")
        DialogSelectMembersWarningInstance.ImageList16 = Me.ImageList16
        DialogSelectMembersWarningInstance.ImageList16Olap = Me.ImageList16Olap
        DialogSelectMembersWarningInstance.SetButtonIcons()
        DialogSelectMembersWarningInstance.ShowDialog(Me)
        If DialogSelectMembersWarningInstance.DialogOk Then
            SelectChildMembers = DialogSelectMembersWarningInstance.Members
        End If
        DialogSelectMembersWarningInstance.Close()
        DialogSelectMembersWarningInstance.Dispose()
        DialogSelectMembersWarningInstance = Nothing

    End Function

    ''' <summary>
    ''' Recursive part of the OK walk. It appends to the shared mvarMdxCommand in tree order with
    ''' the same exact-type and placeholder rules as the top-level loop. Recursion depth follows the
    ''' depth of the expanded tree.
    ''' </summary>
    Private Sub CheckNodeSelected(ByVal MyNodes As System.Windows.Forms.TreeNodeCollection)
        For Each TreeNodeTmp As System.Windows.Forms.TreeNode In MyNodes
            If TreeNodeTmp.Checked Then
                If TreeNodeTmp.Tag IsNot Nothing Then
                    If True = (TreeNodeTmp.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)) Then
                        Dim MemberTmp As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = DirectCast(TreeNodeTmp.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                        mvarMdxCommand += MemberTmp.UniqueName & "|"
                    End If
                End If
            End If

            If TreeNodeTmp.GetNodeCount(False) > 0 Then
                If TreeNodeTmp.GetNodeCount(False) = 1 AndAlso TreeNodeTmp.Nodes(0).Text = DUMMY_NODE_CAPTION Then
                    'skip
                Else
                    'Recursive-ban néz végig a teljes node-rendszeren
                    CheckNodeSelected(TreeNodeTmp.Nodes)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Puts each "|"-separated part on its own line and tidies whitespace. The Finally block
    ''' returns whatever had been built when an exception occurred, and an empty input comes back
    ''' empty.
    ''' </summary>
    Private Function OptimizeMdxCommand(ByVal MyInputString As String) As String
        Dim MyOutputString As String = String.Empty
        Try
            MyOutputString = MyInputString
            If MyOutputString.Length > 0 Then
                ' Tabs become three spaces, so the later loop can also strip them when they start
                ' a line.
                MyOutputString = Replace(MyOutputString, "|", vbCrLf)
                MyOutputString = Replace(MyOutputString, vbTab, "   ")
                MyOutputString = MyOutputString.Trim

                ' Repeats until no blank line remains, because a single Replace leaves one empty
                ' line out of every three consecutive breaks.
                While InStr(1, MyOutputString, vbCrLf & vbCrLf, vbTextCompare) > 0
                    MyOutputString = Replace(MyOutputString, vbCrLf & vbCrLf, vbCrLf)
                    MyOutputString = MyOutputString.Trim
                End While

                ' Removes leading spaces from each line one space per pass, until no line starts
                ' with a space.
                While InStr(1, MyOutputString, vbCrLf & " ", vbTextCompare) > 0
                    MyOutputString = Replace(MyOutputString, vbCrLf & " ", vbCrLf)
                    MyOutputString = MyOutputString.Trim
                End While

                If Microsoft.VisualBasic.Left(MyOutputString, vbCrLf.Length) = vbCrLf Then
                    MyOutputString = Mid(MyOutputString, vbCrLf.Length + 1)
                End If

                If Microsoft.VisualBasic.Right(MyOutputString, vbCrLf.Length) = vbCrLf Then
                    MyOutputString = Mid(MyOutputString, 1, MyOutputString.Length - vbCrLf.Length)
                End If

            End If


        Catch ex As Exception

        Finally
            OptimizeMdxCommand = MyOutputString
        End Try
    End Function

    ''' <summary>
    ''' GetNodeAt matches anywhere on a node's row. The Bounds check narrows a hit to the node's
    ''' label area, so the tooltip shows only over the text itself.
    ''' </summary>
    Private Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.TreeNode
        NodeHitTest = Nothing
        Dim node As System.Windows.Forms.TreeNode = TreeViewControl.GetNodeAt(x, y)
        If (Not node Is Nothing) Then
            Dim nodePoint = New Point()
            nodePoint.X = x
            nodePoint.Y = y
            Dim nodeBounds = node.Bounds
            If nodeBounds.Contains(nodePoint) Then
                Return node
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Clears the tooltip over empty space, over placeholder nodes and when reading a member's
    ''' tooltip fails. Otherwise it shows the member's ShortTooltip.
    ''' </summary>
    Private Sub TreeViewControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseMove
        Dim strTooltip As String = String.Empty
        Dim nodeTmp As System.Windows.Forms.TreeNode = NodeHitTest(e.X, e.Y)
        If nodeTmp Is Nothing Then
            mvarMembersTooltip.ToolTipText = String.Empty
        Else

            If nodeTmp.Tag Is Nothing Then
                mvarMembersTooltip.ToolTipText = String.Empty
            Else

                Try
                    If True = (nodeTmp.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)) Then
                        strTooltip = DirectCast(nodeTmp.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).ShortTooltip
                    End If
                Catch ex As Exception
                    strTooltip = String.Empty
                End Try

                ' The text is reassigned only when it changes, so moving within one label does not
                ' reset the tooltip on every mouse event.
                If strTooltip = mvarMembersTooltip.ToolTipText Then
                Else
                    mvarMembersTooltip.ToolTipText = strTooltip
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' If loading produced nothing, AddMembers left a placeholder again; collapsing hides it.
    ''' Because the placeholder remains, the next expand tries loading once more.
    ''' </summary>
    Private Sub TreeViewControl_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterExpand
        Dim NodeTemp As System.Windows.Forms.TreeNode = e.Node
        If NodeTemp Is Nothing Then
            Exit Sub
        End If

        If NodeTemp.GetNodeCount(False) = 1 AndAlso NodeTemp.Nodes(0).Text = DUMMY_NODE_CAPTION Then
            NodeTemp.Collapse()
        End If

    End Sub

    ''' <summary>
    ''' Loading happens only when the node still has exactly its placeholder child. Nodes that were
    ''' already filled expand without another fetch.
    ''' </summary>
    Private Sub TreeViewControl_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewControl.BeforeExpand
        Dim NodeTemp As System.Windows.Forms.TreeNode = e.Node
        If NodeTemp Is Nothing Then
            Exit Sub
        End If

        If NodeTemp.GetNodeCount(False) <> 1 Or NodeTemp.Nodes(0).Text <> DUMMY_NODE_CAPTION Then
            Exit Sub
        End If

        ' The placeholder must be removed first, so it does not stay among the real children.
        NodeTemp.Nodes.Clear()
        AddMembers(NodeTemp)

    End Sub

    ''' <summary>
    ''' Fills a node's children from its Tag. A Level tag uses the same at-or-above threshold rule
    ''' as the roots. A Member tag opens the warning dialog only when both MemberChildrenCardinality
    ''' and TrueChildCount exceed the threshold. For example, with a threshold of 1000, a
    ''' cardinality of 1500 and a true child count of 800, the children load directly.
    ''' </summary>
    Private Sub AddMembers(ByVal ParentNode As System.Windows.Forms.TreeNode)
        If ParentNode Is Nothing Then
            Exit Sub
        End If

        If ParentNode.Tag Is Nothing Then
            Exit Sub
        End If

        Me.Cursor = Cursors.WaitCursor

        ' The tag check needs an exact type match, so a tag that is neither Level nor Member adds
        ' nothing and only the placeholder restoration below applies.
        If True = (ParentNode.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)) Then
            'Level
            Dim LevelTmp As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = DirectCast(ParentNode.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
            Dim MemberListTemp As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members

            If LevelTmp.Cardinality >= LevelTmp.Server.LargeLevelTreshold Then
                MemberListTemp = SelectLevelMembers(LevelTmp)
            Else
                MemberListTemp = LevelTmp.AdomdMembers
            End If

            TreeViewControl.BeginUpdate()

            If MemberListTemp IsNot Nothing Then
                If MemberListTemp.Count > 0 Then
                    For Each ElementTemp As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member In MemberListTemp
                        Dim TreeNodeTmp As System.Windows.Forms.TreeNode
                        If ElementTemp.MemberExpression = "" Then
                            TreeNodeTmp = New System.Windows.Forms.TreeNode(ElementTemp.MemberCaption, 33, 33)
                        Else
                            TreeNodeTmp = New System.Windows.Forms.TreeNode(ElementTemp.MemberCaption, 34, 34)
                        End If

                        TreeNodeTmp.Tag = ElementTemp
                        ParentNode.Nodes.Add(TreeNodeTmp)

                        If ElementTemp.MemberChildrenCardinality > 0 Then
                            Dim TreeNodeDummy As New System.Windows.Forms.TreeNode(DUMMY_NODE_CAPTION)
                            TreeNodeTmp.Nodes.Add(TreeNodeDummy)
                        End If
                    Next
                End If
            End If

            TreeViewControl.EndUpdate()
        ElseIf True = (ParentNode.Tag.GetType Is GetType(Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)) Then
            'Member
            Dim MemberTmp As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = DirectCast(ParentNode.Tag, Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
            Dim MemberListTemp As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members
            If MemberTmp.MemberChildrenCardinality > MemberTmp.Server.LargeLevelTreshold Then
                If MemberTmp.TrueChildCount > MemberTmp.Server.LargeLevelTreshold Then
                    MemberListTemp = SelectChildMembers(MemberTmp)
                Else
                    MemberListTemp = MemberTmp.AdomdChildren
                End If
            Else
                MemberListTemp = MemberTmp.AdomdChildren
            End If

            TreeViewControl.BeginUpdate()

            If MemberListTemp IsNot Nothing Then
                If MemberListTemp.Count > 0 Then

                    For Each ChildMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member In MemberListTemp

                        ' Placeholder members get no node of their own; AddCascadeMembers lifts
                        ' their descendants directly under ParentNode.
                        If ChildMember.MemberIsPlaceholder Then
                            AddCascadeMembers(ChildMember, ParentNode)
                        Else
                            Dim TreeNodeTmp As System.Windows.Forms.TreeNode
                            If ChildMember.MemberExpression = "" Then
                                TreeNodeTmp = New System.Windows.Forms.TreeNode(ChildMember.MemberCaption, 33, 33)
                            Else
                                TreeNodeTmp = New System.Windows.Forms.TreeNode(ChildMember.MemberCaption, 34, 34)
                            End If

                            TreeNodeTmp.Tag = ChildMember

                            ParentNode.Nodes.Add(TreeNodeTmp)

                            If ChildMember.MemberChildrenCardinality > 0 Then
                                Dim TreeNodeDummy As New System.Windows.Forms.TreeNode(DUMMY_NODE_CAPTION)
                                TreeNodeTmp.Nodes.Add(TreeNodeDummy)
                            End If
                        End If
                    Next
                End If
            End If

            TreeViewControl.EndUpdate()
        End If

        ' Restoring a placeholder when nothing was added keeps the expand button, which lets
        ' AfterExpand collapse the node and lets a later expand try loading again.
        If ParentNode.GetNodeCount(False) = 0 Then
            Dim TreeNodeDummy As New System.Windows.Forms.TreeNode(DUMMY_NODE_CAPTION)
            ParentNode.Nodes.Add(TreeNodeDummy)
        End If

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Recursively flattens chains of placeholder members, adding every real descendant under
    ''' MyParentNode with the same threshold and node-building rules as AddMembers. It calls no
    ''' BeginUpdate itself and runs inside AddMembers' update block.
    ''' </summary>
    Private Sub AddCascadeMembers(ByRef MyParentMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member, ByRef MyParentNode As System.Windows.Forms.TreeNode)

        Dim MyMembers As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Members

        If MyParentMember.MemberChildrenCardinality > MyParentMember.Server.LargeLevelTreshold Then
            If MyParentMember.TrueChildCount > MyParentMember.Server.LargeLevelTreshold Then
                MyMembers = SelectChildMembers(MyParentMember)
            Else
                MyMembers = MyParentMember.AdomdChildren
            End If
        Else
            MyMembers = MyParentMember.AdomdChildren
        End If

        If MyMembers IsNot Nothing Then
            If MyMembers.Count > 0 Then

                For Each ChildMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member In MyMembers

                    If ChildMember.MemberIsPlaceholder Then
                        ' Nested placeholders pass the same parent node along, so placeholders
                        ' nested to any depth still produce a flat list under one node.
                        AddCascadeMembers(ChildMember, MyParentNode)
                    Else
                        Dim TreeNodeTmp As System.Windows.Forms.TreeNode
                        If ChildMember.MemberExpression = "" Then
                            TreeNodeTmp = New System.Windows.Forms.TreeNode(ChildMember.MemberCaption, 33, 33)
                        Else
                            TreeNodeTmp = New System.Windows.Forms.TreeNode(ChildMember.MemberCaption, 34, 34)
                        End If

                        TreeNodeTmp.Tag = ChildMember

                        MyParentNode.Nodes.Add(TreeNodeTmp)

                        If ChildMember.MemberChildrenCardinality > 0 Then
                            Dim TreeNodeDummy As New System.Windows.Forms.TreeNode(DUMMY_NODE_CAPTION)
                            TreeNodeTmp.Nodes.Add(TreeNodeDummy)
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter and Escape call the OK and Cancel handlers directly with no sender, so they give the
    ''' same results as the buttons, including the "no member selected" message.
    ''' </summary>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            OnButtonOkClick(Nothing, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape Then
            OnButtonCancelClick(Nothing, EventArgs.Empty)
        End If
    End Sub

#End Region


End Class
End Namespace
