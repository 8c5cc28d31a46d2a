' Builds an MDX expression for a query parameter from what the user picks in this popup, and
' handles the list, tree and button events that drive that choice. The first tab takes one list
' item and turns its tagged OLAP object into a unique name. The second tab collects the checked
' tree nodes into a list joined by ",|". On OK, GetMdxCommand fills mvarMdxCommand and
' mvarWithMembers, falling back to the parameter's default value when the result is empty. Tree
' nodes are filled on demand: a single placeholder child is swapped for real members when the node
' is first expanded.
Imports GarroTix.Constants
Imports GarroTix.Utils
Imports System.Runtime.InteropServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.CommonConsts
Partial Public Class DialogPopupParamHeirarchyMembers
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Fields"

#End Region

#Region "Functions"
    ''' <summary>
    ''' Rebuilds the result from nothing on every call. For a Level it may open further dialogs, and
    ''' it returns "" when nothing usable is chosen.
    ''' </summary>
    Private Function GetMdxCommand() As String
        ' Both the command and the list of measures that need WITH MEMBER definitions are reset,
        ' so a second OK press does not carry over an earlier selection.
        mvarMdxCommand = ""
        If mvarWithMembers Is Nothing Then mvarWithMembers = New ArrayList
        mvarWithMembers.Clear()
        ' Page 0 reads the single item selected in the list view; page 1 reads the check marks in
        ' the tree view.
        Select Case tabMain.SelectedPageIndex
            Case 0
                'single item select
                If mvarSelectedItem Is Nothing Then Return mvarMdxCommand
                If mvarSelectedItem.Tag Is Nothing Then Return mvarMdxCommand
                ' Types are compared exactly with GetType, so a subclass of one of these types
                ' falls through to the default-value branch.
                If mvarSelectedItem.Tag.GetType Is GetType(Dimension) Then
                    mvarMdxCommand = CType(mvarSelectedItem.Tag, Dimension).UniqueName
                ElseIf mvarSelectedItem.Tag.GetType Is GetType(Heirarchy) Then
                    mvarMdxCommand = CType(mvarSelectedItem.Tag, Heirarchy).UniqueName
                ElseIf mvarSelectedItem.Tag.GetType Is GetType(Level) Then
                    mvarMdxCommand = CType(mvarSelectedItem.Tag, Level).UniqueName
                    Dim IncludeMembers As Boolean = False
                    ' A default value ending in ".MEMBERS", in any letter case, asks for the
                    ' member set of the level. For example, "[Time].[Year].Members" sets
                    ' IncludeMembers, so choosing "all" later gives "[Time].[Year].AllMembers".
                    If UCase(Microsoft.VisualBasic.Strings.Right(mvarQueryParameter.MdxParameterDefaultValue, Len(".MEMBERS"))) = UCase(".MEMBERS") Then
                        IncludeMembers = True
                    End If
                    If UCase(Microsoft.VisualBasic.Strings.Right(mvarQueryParameter.MdxParameterDefaultValue, Len(".MEMBERS"))) = UCase(".MEMBERS") Then mvarMdxCommand = mvarMdxCommand & Microsoft.VisualBasic.Strings.Right(mvarQueryParameter.MdxParameterDefaultValue, Len(".MEMBERS"))
                    ' This assignment replaces whatever was built above; the level result comes
                    ' only from GetLevelMdxCommand and its dialogs.
                    mvarMdxCommand = GetLevelMdxCommand(CType(mvarSelectedItem.Tag, Level), IncludeMembers)
                ElseIf mvarSelectedItem.Tag.GetType Is GetType(Member) Then
                    mvarMdxCommand = CType(mvarSelectedItem.Tag, Member).UniqueName
                ElseIf mvarSelectedItem.Tag.GetType Is GetType(Measure) Then
                    mvarMdxCommand = CType(mvarSelectedItem.Tag, Measure).UniqueName
                    ' Only measures with a non-empty WITH MEMBER expression are recorded, so their
                    ' definitions can go with the command.
                    If CType(mvarSelectedItem.Tag, Measure).WithMemberExpression <> String.Empty Then
                        mvarWithMembers.Add(mvarSelectedItem.Tag)
                    End If
                ElseIf mvarSelectedItem.Tag.GetType Is GetType(LevelProperty) Then
                    mvarMdxCommand = CType(mvarSelectedItem.Tag, LevelProperty).UniqueName
                ElseIf mvarSelectedItem.Tag.GetType Is GetType(MemberProperty) Then
                    mvarMdxCommand = CType(mvarSelectedItem.Tag, MemberProperty).UniqueName
                ElseIf mvarSelectedItem.Tag.GetType Is GetType(String) Then
                    ' For a cube property description, the choice follows the default's quoting.
                    ' If the default is "\"Sales\"" and the tag is Budget, the result is
                    ' "\"Budget\"".
                    If mvarQueryParameter.MdxParameterItemType = QueryParameterItemTypeEnumeration.CubePropDescription Then
                        If UCase(Microsoft.VisualBasic.Strings.Left(mvarQueryParameter.MdxParameterDefaultValue, 1)) = UCase("""") AndAlso UCase(Microsoft.VisualBasic.Strings.Right(mvarQueryParameter.MdxParameterDefaultValue, 1)) = UCase("""") Then
                            mvarMdxCommand = """" & CStr(mvarSelectedItem.Tag) & """"
                        Else
                            mvarMdxCommand = CStr(mvarSelectedItem.Tag)
                        End If
                    End If
                    ' This covers other item types, or an empty result above: the raw tag text is
                    ' used as it is.
                    If mvarMdxCommand.Equals(String.Empty) Then mvarMdxCommand = CStr(mvarSelectedItem.Tag)
                ElseIf mvarSelectedItem.Tag.GetType Is GetType(NamedSet) Then
                    mvarMdxCommand = CType(mvarSelectedItem.Tag, NamedSet).UniqueName
                Else
                    ' Tag types that are not recognised keep the parameter's default value.
                    mvarMdxCommand = mvarQueryParameter.MdxParameterDefaultValue
                End If
            Case 1
                'multiselect
                If Not mvarInternalMeasures Is Nothing Then mvarInternalMeasures.Clear()
                ' Members are appended in tree order as the loop runs. Measures are gathered first
                ' and appended after all members, so in the result they always come last.
                If TreeViewControl.GetNodeCount(False) > 0 Then
                    For Each nodeChild As TreeNode In TreeViewControl.Nodes
                        If nodeChild.Checked Then
                            If Not nodeChild.Tag Is Nothing Then
                                Select Case True
                                    Case CBool(nodeChild.Tag.GetType Is GetType(Member))
                                        Dim MyMember As Member = CType(nodeChild.Tag, Member)
                                        mvarMdxCommand = mvarMdxCommand & MyMember.UniqueName & "|"
                                    Case CBool(nodeChild.Tag.GetType Is GetType(Measure))
                                        Dim MyMeasure As Measure = CType(nodeChild.Tag, Measure)
                                        If mvarInternalMeasures Is Nothing Then mvarInternalMeasures = New InternalMeasures
                                        mvarInternalMeasures.Add(MyMeasure)
                                End Select
                            End If
                        End If
                        'recursive function
                        If nodeChild.GetNodeCount(False) > 0 Then
                            ' A node whose only child is the placeholder has never been expanded,
                            ' so it has no real children to visit.
                            If nodeChild.GetNodeCount(False) = 1 AndAlso nodeChild.Nodes(0).Text = DUMMY_NODE_CAPTION Then
                            Else
                                ' Nested levels are handed to CheckNodeSelected instead of being
                                ' walked in this loop.
                                CheckNodeSelected(nodeChild.Nodes)
                            End If
                        End If
                    Next
                End If
                If Not mvarInternalMeasures Is Nothing Then
                    If mvarInternalMeasures.Count > 0 Then
                        For Each MyMeasure As Measure In mvarInternalMeasures
                            mvarMdxCommand = mvarMdxCommand & MyMeasure.UniqueName & "|"
                            If Not MyMeasure.WithMemberExpression = String.Empty Then mvarWithMembers.Add(MyMeasure)
                        Next
                    End If
                End If
                ' If nothing is checked, "" is returned, and ButtonOk_Click then uses the default
                ' value.
                If mvarMdxCommand.Equals(String.Empty) Then Return mvarMdxCommand
                ' The trailing bar is removed and each separator becomes ",|". For example,
                ' "[A].[x]|[A].[y]|" becomes "[A].[x],|[A].[y]".
                If Microsoft.VisualBasic.Strings.Right(mvarMdxCommand, 1).Equals("|") Then
                    mvarMdxCommand = Microsoft.VisualBasic.Strings.Mid(mvarMdxCommand, 1, mvarMdxCommand.Length - 1)
                    mvarMdxCommand = Replace(mvarMdxCommand, "|", ",|")
                End If
        End Select
        Return mvarMdxCommand
    End Function

    ''' <summary>
    ''' Asks the user how to limit a level through DialogSelectMembersWarning. If more than one
    ''' member is picked, a second dialog orders them. Cancelling the first dialog, or the second
    ''' one, returns "".
    ''' </summary>
    Private Function GetLevelMdxCommand(ByRef MyLevel As Level, Optional ByVal MyIncludeMembers As Boolean = True) As String
        Dim MyCommand As String = ""
        Dim MyDialogSelectMembersWarning As DialogSelectMembersWarning


        Dim MyDialogResult As Boolean = False
        Dim MyMembers As Members = Nothing

        MyDialogSelectMembersWarning = New DialogSelectMembersWarning(MyLevel, "")
        MyDialogSelectMembersWarning.ImageList16 = ImageList16
        MyDialogSelectMembersWarning.ImageList16Olap = ImageList16Olap
        ' The warning dialog opens with the all-members choice preset.
        MyDialogSelectMembersWarning.AllMembers = True
        MyDialogSelectMembersWarning.ResetLocalization()
        MyDialogSelectMembersWarning.SetButtonIcons()
        MyDialogSelectMembersWarning.ShowDialog(Me)

        ' DialogOk is read before the form is closed and disposed below, because the choices are
        ' lost after that.
        If MyDialogSelectMembersWarning.DialogOk Then

            MyDialogResult = True

            Select Case True
                Case CBool(MyDialogSelectMembersWarning.IsAllSelected)
                    If MyIncludeMembers Then
                        ' IncludeMembers comes from the parameter's default. Without it, only the
                        ' level's unique name is returned.
                        MyCommand = MyLevel.UniqueName & ".AllMembers"
                    Else
                        MyCommand = MyLevel.UniqueName
                    End If

                Case CBool(MyDialogSelectMembersWarning.IsRestrictionSelected)
                    MyMembers = MyDialogSelectMembersWarning.Members
                    ' If more than one member is selected, MyCommand is left empty on purpose so
                    ' that the organize dialog below runs. If Members is Nothing, MyCommand also
                    ' stays empty and no second dialog is shown.
                    If MyMembers Is Nothing OrElse MyMembers.Count > 1 Then
                    Else
                        MyCommand = MyDialogSelectMembersWarning.MDXCommand
                    End If

                Case CBool(MyDialogSelectMembersWarning.IsComplexSelected)
                    MyMembers = MyDialogSelectMembersWarning.Members
                    If MyMembers Is Nothing OrElse MyMembers.Count > 1 Then
                    Else
                        MyCommand = MyDialogSelectMembersWarning.MDXCommand
                    End If

            End Select
        End If

        ' The warning dialog is released before any second dialog is opened, so only one modal
        ' form is shown at a time.
        MyDialogSelectMembersWarning.Close()
        MyDialogSelectMembersWarning.Dispose()
        MyDialogSelectMembersWarning = Nothing

        ' This runs only after the user confirmed the first dialog but no command came out of it.
        If MyDialogResult AndAlso MyCommand = "" Then
            If Not MyMembers Is Nothing AndAlso MyMembers.Count > 1 Then

                Dim MyWithMembers As ArrayList = Nothing

                ' The level's hierarchy and the selected members go to the organize dialog, and
                ' its MdxCommand becomes the result only when that dialog is confirmed.
                Dim MyFrmOrganizeSearchMembers As DialogOrganizeSearchMembers = New DialogOrganizeSearchMembers(MyLevel.Heirarchy, MyMembers, False)
                MyFrmOrganizeSearchMembers.ImageList16 = ImageList16
                MyFrmOrganizeSearchMembers.ImageList16Olap = ImageList16Olap
                MyFrmOrganizeSearchMembers.SetButtonIcons()
                MyFrmOrganizeSearchMembers.ShowDialog(Me)
                If MyFrmOrganizeSearchMembers.DialogOk Then
                    MyCommand = MyFrmOrganizeSearchMembers.MdxCommand
                End If
                MyFrmOrganizeSearchMembers.Close()
                MyFrmOrganizeSearchMembers.Dispose()
                MyFrmOrganizeSearchMembers = Nothing
            End If
        End If

        Return MyCommand
    End Function
#End Region

#Region "Events"
    Private Sub ButtonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
        ' The form is hidden rather than closed, so mvarMdxCommand and mvarDialogOk can still be
        ' read after ShowDialog returns. An empty result becomes the parameter's default value.
        mvarMdxCommand = GetMdxCommand()
        If mvarMdxCommand = "" Then mvarMdxCommand = mvarQueryParameter.MdxParameterDefaultValue
        mvarDialogOk = True
        Me.Hide()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        mvarDialogOk = False
        Me.Hide()
    End Sub

    Private Sub ButtonHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonHelp.Click
        Try
            ' The Croatian culture opens the HR help topic, and every other culture falls through
            ' to the English topic. Errors from the help viewer are swallowed so the dialog stays
            ' open.
            If Not My.Resources.CubePlayerLocalization.Culture Is Nothing Then
                Select Case My.Resources.CubePlayerLocalization.Culture.Name.ToString
                    Case "hr-HR"
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.Dialogs_DialogPopupParamMembers_Query, LanguageEnum.HR)
                        Exit Sub
                    Case ""
                        HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.Dialogs_DialogPopupParamMembers_Query, LanguageEnum.EN)
                        Exit Sub
                End Select
            End If

            HTMLHelp.HTMLHelp.ShowHelpTopic(Me.Handle, HTMLHelp.Mappings.Dialogs_DialogPopupParamMembers_Query, LanguageEnum.EN)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ListViewControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DoubleClick
        ' A double-click acts as OK only when the last mouse press landed on a tagged item.
        If mvarSelectedItem Is Nothing Then Exit Sub
        ButtonOk_Click(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Each press clears the selection and disables OK first. Only a hit on an item that has a Tag
    ''' sets it again, so clicking empty space leaves nothing selected.
    ''' </summary>
    Private Sub ListViewControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        Dim MyNode As System.Windows.Forms.ListViewItem
        ButtonOk.Enabled = False
        mvarSelectedItem = Nothing
        If ListViewControl.Items Is Nothing Then Exit Sub
        If ListViewControl.Items.Count <= 0 Then Exit Sub
        MyNode = NodeHitTest(e.X, e.Y)
        If MyNode Is Nothing Then Exit Sub
        If MyNode.Tag Is Nothing Then Exit Sub
        mvarSelectedItem = MyNode
        UpdatButtonStatus()
    End Sub

    Private Sub ListViewControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
        Try
            ' The first column takes 95% of the control width; for example, 400 pixels gives 380.
            ' The exception is swallowed when there are no columns yet.
            ListViewControl.Columns(0).Width = CInt(ListViewControl.Width * 0.95)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' GetItemAt can return an item for a point in its row; this extra check keeps only hits inside
    ''' the item's own Bounds.
    ''' </summary>
    Protected Overridable Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.ListViewItem
        Dim MyItem As System.Windows.Forms.ListViewItem
        MyItem = ListViewControl.GetItemAt(x, y)
        If Not MyItem Is Nothing Then
            Dim ptMouseClick As System.Drawing.Point = New System.Drawing.Point
            ptMouseClick.X = x
            ptMouseClick.Y = y
            Dim bRect As System.Drawing.Rectangle = MyItem.Bounds
            If bRect.Contains(ptMouseClick) Then Return MyItem
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The tree version of the same bounds check, used for tooltips.
    ''' </summary>
    Private Function TreeNodeHitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.TreeNode
        Dim MyNode As System.Windows.Forms.TreeNode
        MyNode = TreeViewControl.GetNodeAt(x, y)
        If Not MyNode Is Nothing Then
            Dim ptMouseClick As System.Drawing.Point = New System.Drawing.Point
            ptMouseClick.X = x
            ptMouseClick.Y = y
            Dim bRect As System.Drawing.Rectangle = MyNode.Bounds
            If bRect.Contains(ptMouseClick) Then Return MyNode
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Every check change disables OK and resets mvarIsNodeChecked; UpdatButtonStatus then sets the
    ''' buttons again.
    ''' </summary>
    Private Sub TreeViewControl_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterCheck
        ButtonOk.Enabled = False
        mvarIsNodeChecked = False
        If mvarHierarchy Is Nothing Then Exit Sub
        If mvarHierarchy.IsMeasureHierarchy Then
            ' Setting Checked from code raises AfterCheck with an Unknown action, which this test
            ' ignores. mvarFirstPass is also set around those changes, so the nested events stop
            ' early.
            If e.Action = TreeViewAction.ByMouse OrElse e.Action = TreeViewAction.ByKeyboard Then
                If mvarFirstPass Then Exit Sub
                If e.Node Is Nothing Then Exit Sub
                If e.Node.Tag Is Nothing Then Exit Sub
                If Not e.Node.Tag.GetType Is GetType(Measure) Then Exit Sub
                mvarSelectedMeasure = Nothing
                mvarSelectedMeasure = CType(e.Node.Tag, Measure)
                If mvarSelectedMeasure Is Nothing Then Exit Sub
                If TreeViewControl.GetNodeCount(False) > 0 Then
                    For Each nodeChild As TreeNode In TreeViewControl.Nodes
                        If Not nodeChild.Tag Is Nothing Then
                            If nodeChild.Tag.GetType Is GetType(Measure) Then
                                Dim nodeMeasure As Measure = CType(nodeChild.Tag, Measure)
                                ' The same measure can appear under several nodes. Every top-level
                                ' copy with the same unique name takes the new check state, and
                                ' CheckAllMeasureNodes is given each branch below.
                                If nodeMeasure.UniqueName.Equals(mvarSelectedMeasure.UniqueName) Then
                                    mvarFirstPass = True
                                    nodeChild.Checked = e.Node.Checked
                                    mvarFirstPass = False
                                End If
                            End If
                        End If
                        If nodeChild.Nodes.Count > 0 Then
                            CheckAllMeasureNodes(nodeChild, e.Node.Checked)
                        End If
                    Next
                    ' Button state is worked out only after all copies are in step, first per
                    ' top-level node and then for the whole form.
                    For Each NodeChild As TreeNode In TreeViewControl.Nodes
                        UpdatButtonStatus(NodeChild)
                    Next
                    UpdatButtonStatus()
                End If
            End If
        Else
            ' Outside a measure hierarchy, only mouse clicks update the buttons. Keyboard toggles
            ' leave OK disabled by the reset above.
            If e.Action = TreeViewAction.ByMouse Then
                'single level select
                If e.Node Is Nothing Then Exit Sub
                If e.Node.Tag Is Nothing Then Exit Sub
                If TreeViewControl.GetNodeCount(False) > 0 Then
                    For Each nodeChild As TreeNode In TreeViewControl.Nodes
                        UpdatButtonStatus(nodeChild)
                    Next
                    UpdatButtonStatus()
                End If
            End If
        End If
    End Sub

    Private Sub TreeViewControl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseMove
        Dim sTooltip As String = String.Empty
        Dim MyNode As System.Windows.Forms.TreeNode = TreeNodeHitTest(e.X, e.Y)
        If MyNode Is Nothing Then
            mvarMembersTooltip.ToolTipText = String.Empty
        ElseIf MyNode.Tag Is Nothing Then
            mvarMembersTooltip.ToolTipText = String.Empty
        Else
            Try
                ' Only Member nodes have a tooltip; any other tag, or an error while reading it,
                ' clears the text.
                Select Case True
                    Case CBool(MyNode.Tag.GetType Is GetType(Member))
                        sTooltip = CType(MyNode.Tag, Member).ShortTooltip
                End Select
            Catch ex As Exception
                sTooltip = String.Empty
            End Try
            ' The text is assigned only when it changes, so the same tooltip is not set again on
            ' every mouse move.
            If Not sTooltip = mvarMembersTooltip.ToolTipText Then
                mvarMembersTooltip.ToolTipText = sTooltip
            End If
        End If
    End Sub

    Private Sub TreeViewControl_AfterExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterExpand
        Dim MyNode As TreeNode = e.Node
        If MyNode Is Nothing Then Exit Sub
        ' If loading left only the placeholder, the node is collapsed again so it does not look
        ' expanded with a fake child.
        If MyNode.GetNodeCount(False) = 1 AndAlso MyNode.Nodes(0).Text = DUMMY_NODE_CAPTION Then
            MyNode.Collapse()
        End If
    End Sub

    Private Sub TreeViewControl_BeforeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewControl.BeforeExpand
        Dim MyNode As TreeNode = e.Node
        If MyNode Is Nothing Then Exit Sub
        ' Only a node that still holds only the placeholder is loaded. Already filled nodes keep
        ' their children.
        If Not MyNode.GetNodeCount(False) = 1 Or Not MyNode.Nodes(0).Text = DUMMY_NODE_CAPTION Then Exit Sub
        ' The placeholder is cleared before AddMembers runs, so the loaded members replace it.
        MyNode.Nodes.Clear()
        AddMembers(MyNode)
    End Sub

#End Region

End Class
