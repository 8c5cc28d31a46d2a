' Handles the context menus and the find window for the dimension tree of an OLAP query designer.
' Most menu handlers take the clicked ToolStripMenuItem's Tag, or nodes from the tree's selection,
' and pass them on through PropertyChanged with a PropertyEnum value naming the target: rows,
' columns, filters, measures or member properties. SelectNode keeps mvarSelectedNode in step with
' the tree's selection, and the Find, Properties, Clear Member and Clear Cache handlers read that
' field rather than the tree. Both ShowFind overloads share one FrmFind held in finder. The clear
' handlers rebuild tree branches in place through AddHierarchies, AddMeasureGroups and
' AddCachedMembers.
Imports GarroTix.Orion
Imports GarroTix.Common
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.UiConstants
Imports GarroTix.Common.OlapConstants
Imports GarroTix.WinForms
Imports GarroTix.Code

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDimensionSource
    Inherits DimensionAllSource
#Region " Fields "

#End Region
#Region " Public interface "
#Region " Properties "

#Region "Menu"

    ''' <summary>
    ''' Gathers a whole set of sibling member nodes from the current tree selection and raises them
    ''' as one AddMembersToFilter change. A selected member contributes all Member-tagged children
    ''' of its parent, itself included. A selected level, or a hierarchy node whose Name starts with
    ''' "Cached|Members", contributes its own Member-tagged children.
    ''' </summary>
    Private Sub OnMenuOlapAddMembersToFilter(ByVal MySender As Object, ByVal e As System.EventArgs) _
 Handles menuOlapAddMembersToFilter.Click
        If MySender Is Nothing Then Return

        ' This is an exact type match, so a subclass of ToolStripMenuItem is ignored, as it is in
        ' the other Add handlers.
        If Not MySender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub

        Dim m As ToolStripMenuItem = DirectCast(MySender, ToolStripMenuItem)

        If m Is Nothing Then Exit Sub
        If m.Tag Is Nothing Then Exit Sub
        If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub
        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

        Dim array As New ArrayList
        ' GetType Is GetType matches only Member itself, not types derived from it; the Level and
        ' Heirarchy tests below work the same way.
        If Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then

            If Me.TreeViewControl.SelectedNode.Parent Is Nothing Then Exit Sub
            If Me.TreeViewControl.SelectedNode.Parent.Tag Is Nothing Then Exit Sub

            ' Example: a parent with four child nodes, three tagged Member and one with no Tag,
            ' yields an array of three nodes.
            If Me.TreeViewControl.SelectedNode.Parent.GetNodeCount(False) > 0 Then
                For Each n As TreeNode In Me.TreeViewControl.SelectedNode.Parent.Nodes
                    If n.Tag Is Nothing = False Then
                        If n.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                            array.Add(n)
                        End If
                    End If
                Next
            End If
        Else
            If Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) Then

                If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub
                If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

                If Me.TreeViewControl.SelectedNode.GetNodeCount(False) > 0 Then
                    For Each n As TreeNode In Me.TreeViewControl.SelectedNode.Nodes
                        If n.Tag Is Nothing = False AndAlso n.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                            array.Add(n)
                        End If
                    Next
                End If
            Else
                ' Other hierarchy nodes, and any other tag type, add nothing, so the array stays
                ' empty and no event is raised.
                If Me.TreeViewControl.SelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy) AndAlso Me.TreeViewControl.SelectedNode.Name.StartsWith("Cached|Members") Then
                    If Me.TreeViewControl.SelectedNode Is Nothing Then Exit Sub
                    If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then Exit Sub

                    If Me.TreeViewControl.SelectedNode.GetNodeCount(False) > 0 Then
                        For Each n As TreeNode In Me.TreeViewControl.SelectedNode.Nodes
                            If n.Tag Is Nothing = False AndAlso n.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member) Then
                                array.Add(n)
                            End If
                        Next
                    End If
                End If
            End If

        End If

        ' The event carries the TreeNode objects themselves, not their Member tags, so listeners
        ' must read each node's Tag.
        If array.Count > 0 Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.AddMembersToFilter, array)
        End If

    End Sub
    Private Sub OnMenuOlapAddToRows(ByVal MySender As Object, ByVal e As System.EventArgs) _
 Handles menuOlapAddToRows.Click
        If MySender Is Nothing Then Return

        If Not MySender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub

        Dim m As ToolStripMenuItem = DirectCast(MySender, ToolStripMenuItem)

        If m Is Nothing Then Exit Sub
        If m.Tag Is Nothing Then Exit Sub

        ' Rows and columns accept only a NamedSet tag, matched exactly; any other tag makes the
        ' click do nothing.
        If m.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet) Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.AddToRows, m.Tag)
        End If

    End Sub
    Private Sub OnMenuOlapAddToColumns(ByVal MySender As Object, ByVal e As System.EventArgs) _
 Handles menuOlapAddToColumns.Click
        If MySender Is Nothing Then Return

        If Not MySender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub

        Dim m As ToolStripMenuItem = DirectCast(MySender, ToolStripMenuItem)

        If m Is Nothing Then Exit Sub
        If m.Tag Is Nothing Then Exit Sub

        If m.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet) Then
            RaiseEvent PropertyChanged(Me, PropertyEnum.AddToColumns, m.Tag)
        End If

    End Sub

    Private Sub OnMenuOlapAddToFilter(ByVal MySender As Object, ByVal e As System.EventArgs) Handles menuOlapAddToFilter.Click
        If MySender Is Nothing Then Return

        If Not MySender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub

        Dim m As ToolStripMenuItem = DirectCast(MySender, ToolStripMenuItem)

        If m Is Nothing Then Exit Sub
        If m.Tag Is Nothing Then Exit Sub

        ' Filters, measures and member properties forward any non-null tag without checking its
        ' type.
        RaiseEvent PropertyChanged(Me, PropertyEnum.AddToFilters, m.Tag)

    End Sub
    Private Sub OnMenuOlapAddToMeasures(ByVal MySender As Object, ByVal e As System.EventArgs) _
 Handles menuOlapAddToMeasures.Click
        If MySender Is Nothing Then Return

        If Not MySender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub

        Dim m As ToolStripMenuItem = DirectCast(MySender, ToolStripMenuItem)

        If m Is Nothing Then Exit Sub
        If m.Tag Is Nothing Then Exit Sub

        RaiseEvent PropertyChanged(Me, PropertyEnum.AddToMeasures, m.Tag)

    End Sub
    Private Sub OnMenuOlapAddToMemberProperties(ByVal MySender As Object, ByVal e As System.EventArgs) _
 Handles menuOlapAddToMemberProperties.Click
        If MySender Is Nothing Then Return

        If Not MySender.GetType Is GetType(ToolStripMenuItem) Then Exit Sub

        Dim m As ToolStripMenuItem = DirectCast(MySender, ToolStripMenuItem)

        If m Is Nothing Then Exit Sub
        If m.Tag Is Nothing Then Exit Sub

        RaiseEvent PropertyChanged(Me, PropertyEnum.AddToMemberProperties, m.Tag)

    End Sub

    Public Sub AddMPDoubleClick()

    End Sub
    ''' <summary>
    ''' Moves the selection to t and updates mvarSelectedNode, which the Find, Properties and Clear
    ''' handlers depend on. The old node's colours go back to white on black before the new one is
    ''' chosen. PaintSelectedNode runs even when t is Nothing, so it repaints the current selection
    ''' in that case.
    ''' </summary>
    Public Sub SelectNode(ByVal t As TreeNode)
        If Me.TreeViewControl.SelectedNode Is Nothing = False Then
            Me.TreeViewControl.SelectedNode.BackColor = Color.White
            Me.TreeViewControl.SelectedNode.ForeColor = Color.Black
        End If

        If t Is Nothing = False Then
            ' Clearing the selection first means the next assignment is a real change, even when t
            ' is already selected.
            Me.TreeViewControl.SelectedNode = Nothing
            Me.TreeViewControl.SelectedNode = t
            mvarSelectedNode = t
            t.EnsureVisible()
            ' Mono draws an unfocused tree's selected node in the tree's own BackColor, never in
            ' the node's, so the inactive colours would not show: the tree takes the focus.
            Me.TreeViewControl.Focus()
        End If
        PaintSelectedNode()
    End Sub
    ''' <summary>
    ''' Shows the find window, reusing the existing one while it is still alive.
    ''' </summary>
    Public Sub ShowFind()
        Dim m_Form As SuperTabControl

        Try
            ' The tab control is expected three parents up; if it is not there, the cast throws
            ' and the catch below reports the error to Orion.Utility.E.
            m_Form = DirectCast(Me.Parent.Parent.Parent, ControlBase.SuperTabControl)

            Dim CreatedNow As Boolean = False
            Dim wasDisposed As Boolean = False

            If finder Is Nothing Then
                finder = New FrmFind(m_Form)
                CreatedNow = True
            End If

            ' A closed form is disposed, so it is rebuilt here; the flag tells the later steps to
            ' set it up the same way as a brand-new form.
            If finder.IsDisposed Then
                finder = New FrmFind(m_Form)
                wasDisposed = True
            End If

            If CreatedNow Or wasDisposed Then
                finder.TopMost = True
                finder.ShowInTaskbar = False
                ' Set only on a new form, so a window the user has moved stays where it is.
                ' Example: Left 0, Width 200, Top 10 gives client point (205, 15), which is then
                ' converted to screen coordinates.
                finder.Location = Me.PointToScreen(New Point(Me.TreeViewControl.Left + TreeViewControl.Width + 5, Me.TreeViewControl.Top + 5))
            End If

            If Not finder.Visible Then
                finder.Show(Me.FindForm)
            End If

            If Not finder.Focused Then
                finder.Select()
                finder.WindowState = FormWindowState.Normal
            End If

            ' The criteria are cleared only for a new form; a reused window keeps the user's last
            ' search.
            If CreatedNow Or wasDisposed Then finder.Clear()

        Catch ex As Exception
            Orion.Utility.E(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the find window as ShowFind does and, when NameToFind is not empty, fills in the
    ''' search before showing it. For the measures hierarchy, TextToFind goes in the Contains box.
    ''' For any other hierarchy, NameToFind goes in the Starts With box and UniqueNameToFind becomes
    ''' the unique name to match.
    ''' </summary>
    Public Sub ShowFind(ByVal NameToFind As String, ByVal UniqueNameToFind As String, ByVal HUniqueName As String, ByVal TextToFind As String)
        Dim m_Form As SuperTabControl

        Try
            m_Form = DirectCast(Me.Parent.Parent.Parent, ControlBase.SuperTabControl)

            Dim CreatedNow As Boolean = False
            Dim wasDisposed As Boolean = False

            If finder Is Nothing Then
                finder = New FrmFind(m_Form)
                CreatedNow = True
            End If

            If finder.IsDisposed Then
                finder = New FrmFind(m_Form)
                wasDisposed = True
            End If

            If CreatedNow Or wasDisposed Then
                finder.TopMost = True
                finder.ShowInTaskbar = False
                finder.Location = Me.PointToScreen(New Point(Me.TreeViewControl.Left + TreeViewControl.Width + 5, Me.TreeViewControl.Top + 5))
            End If

            ' An empty NameToFind leaves the criteria alone, so this call then behaves like the
            ' parameterless overload.
            If NameToFind <> "" Then

                finder.HUniquenameToFind = HUniqueName
                finder.UniqueNameToFind = NameToFind
                finder.CheckUniqueName = True
                ' Blocks the Clear call below so the criteria just entered survive on a new form.
                WaitToClearClear = True
                ' ToUpper makes the comparison case-insensitive, so "[measures]" takes this branch
                ' too.
                If HUniqueName.ToUpper = "[MEASURES]" Then
                    finder.txtCriteriaContains.Text = TextToFind
                Else
                    ' This replaces the NameToFind value set above with the real unique name; the
                    ' measures branch keeps NameToFind.
                    finder.CheckUniqueName = True
                    finder.UniqueNameToFind = UniqueNameToFind
                    finder.txtCriteriaStartWith.Text = NameToFind
                End If

            End If


            If Not finder.Visible Then
                finder.Show(Me.FindForm)
            End If
            If Not finder.Focused Then finder.Select()

            If (CreatedNow Or wasDisposed) AndAlso WaitToClearClear = False Then
                finder.Clear()

            End If

        Catch ex As Exception
            Orion.Utility.E(ex)
        End Try
        ' Reset outside the Try so that an exception cannot leave Clear suppressed for the next
        ' call.
        WaitToClearClear = False
    End Sub

    ''' <summary>
    ''' Opens the find window only while a node with a Tag is selected and the sender is a menu
    ''' item; otherwise the click is ignored.
    ''' </summary>
    Private Sub OnMenuFind(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuFind.Click
        If mvarSelectedNode Is Nothing Then
            Exit Sub
        ElseIf mvarSelectedNode.Tag Is Nothing Then
            Exit Sub
        ElseIf sender Is Nothing OrElse Not TypeOf sender Is ToolStripMenuItem Then
            Exit Sub
        End If
        Dim m As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        If m Is Nothing = False Then
            ShowFind()
        End If
    End Sub
    ''' <summary>
    ''' Cube view entries act like radio items: every entry tagged with a CubeView is unchecked, the
    ''' clicked one is checked, and the view is passed on. The entry tagged "COMPATIBILITY" instead
    ''' toggles its own check mark.
    ''' </summary>
    Private Sub menuCubeViews_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles menuCubeViews.DropDownItemClicked

        If TypeOf e.ClickedItem.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CubeView Then

            For Each mnuView As ToolStripItem In menuCubeViews.DropDownItems
                If TypeOf mnuView Is ToolStripMenuItem Then
                    If TypeOf mnuView.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CubeView Then
                        CType(mnuView, ToolStripMenuItem).Checked = False
                    End If
                End If
            Next

            CType(e.ClickedItem, ToolStripMenuItem).Checked = True


            ' The delegate is copied into a local first, so the null test and the call both use
            ' the same reference.
            Dim cubeViewHandler As OnCubeViewChangedHandler = MyBase.CubeViewChanged
            If cubeViewHandler IsNot Nothing Then cubeViewHandler.Invoke(New CubeViewChangedEventArgs(CType(CType(e.ClickedItem, ToolStripMenuItem).Tag, Connectors.MSOlap80.AdomdInterop.Server.CubeView)))
        ElseIf CType(e.ClickedItem.Tag, String) = "COMPATIBILITY" Then
            CType(e.ClickedItem, ToolStripMenuItem).Checked = Not CType(e.ClickedItem, ToolStripMenuItem).Checked
            ' The new check state goes into the query designer before the event is raised, so
            ' listeners already see the updated setting.
            mvarQueryDesigner.UseDimensionMeasureCompatibility = CType(e.ClickedItem, ToolStripMenuItem).Checked

            RaiseEvent UseDimensionMeasureCompatibilityChanged(Me, New System.EventArgs)
        End If

    End Sub
    ''' <summary>
    ''' A menu item tagged with a ParserMemberProperty reports that property's Level. In every other
    ''' case the selected node's tag is reported. In both cases the PropertyEnum value is
    ''' MemberProperties.
    ''' </summary>
    Private Sub OnMenuProperties(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuProperties.Click
        If mvarSelectedNode Is Nothing Then
            Exit Sub
        ElseIf mvarSelectedNode.Tag Is Nothing Then
            Exit Sub
        End If
        If sender IsNot Nothing AndAlso TypeOf sender Is ToolStripMenuItem Then
            Dim m As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            If m Is Nothing = False Then
                If TypeOf (m.Tag) Is GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty Then
                    Dim p As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty = CType(m.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty)
                    If p Is Nothing = False Then
                        RaiseEvent PropertyChanged(Me, PropertyEnum.MemberProperties, p.Level)
                        Exit Sub
                    End If
                End If
            End If
        End If

        RaiseEvent PropertyChanged(Me, PropertyEnum.MemberProperties, mvarSelectedNode.Tag)

    End Sub
    ''' <summary>
    ''' Resets a member or measures branch of the tree. The exact node type on the Tag decides what
    ''' happens.
    ''' </summary>
    Private Sub OnMenuClearMember(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuClearMember.Click
        Dim n As TreeNode
        If mvarSelectedNode Is Nothing Then
            Exit Sub
        ElseIf mvarSelectedNode.Tag Is Nothing Then
            Exit Sub
        End If
        Select Case True
            Case mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                Dim m As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                ' A member whose children cardinality is zero or less, or whose children are
                ' already loaded, is removed from the tree entirely. The Remove call is wrapped so
                ' that an exception from it does not stop the handler.
                If m.MemberChildrenCardinality <= 0 Then
                    mvarSelectedNode.Nodes.Clear()
                    Try
                        mvarSelectedNode.Remove()
                    Catch ex As Exception
                    End Try
                ElseIf mvarSelectedNode.GetNodeCount(False) > 0 Then
                    mvarSelectedNode.Nodes.Clear()
                    Try
                        mvarSelectedNode.Remove()
                    Catch ex As Exception
                    End Try
                Else
                    ' A member that has children but none loaded gets a placeholder child and is
                    ' collapsed, so it keeps its expand sign.
                    n = New TreeNode("_Dummy_node_")
                    mvarSelectedNode.Nodes.Add(n)
                    mvarSelectedNode.Collapse()
                End If
            Case mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                Dim m As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                ' Only the measures dimension is rebuilt; other dimensions are left unchanged. The
                ' existing children are dropped first so the rebuild does not duplicate them.
                If m.IsMeasureDimension Then
                    If mvarSelectedNode.GetNodeCount(False) > 0 Then mvarSelectedNode.Nodes.Clear()
                    ' Value 0 rebuilds through AddHierarchies and value 1 through
                    ' AddMeasureGroups. Any other value leaves the node empty, as does a dimension
                    ' with no hierarchies.
                    Select Case m.ServerType
                        Case 0
                            If m.Heirarchies.Count > 0 Then
                                AddHierarchies(mvarSelectedNode)
                            End If
                        Case 1
                            If m.Heirarchies.Count > 0 Then
                                ' AddMeasureGroups needs a VisibilitySupportedNode; the cast
                                ' throws if the selected node is a plain TreeNode.
                                AddMeasureGroups(CType(mvarSelectedNode, VisibilitySupportedNode))
                            End If
                    End Select
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Rebuilds the cached-members list under a hierarchy node, or rebuilds the measures dimension
    ''' the same way Clear Member does.
    ''' </summary>
    Private Sub OnMenuClearCache(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuClearCache.Click
        If mvarSelectedNode Is Nothing Then
            Exit Sub
        ElseIf mvarSelectedNode.Tag Is Nothing Then
            Exit Sub
        End If
        Select Case True
            Case mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                ' The children are removed before AddCachedMembers runs so the refreshed list
                ' replaces the old one instead of being added to it.
                If mvarSelectedNode.GetNodeCount(False) > 0 Then mvarSelectedNode.Nodes.Clear()
                Me.AddCachedMembers(mvarSelectedNode)

            Case mvarSelectedNode.Tag.GetType() Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                Dim m As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension = CType(mvarSelectedNode.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                If m.IsMeasureDimension Then
                    If mvarSelectedNode.GetNodeCount(False) > 0 Then mvarSelectedNode.Nodes.Clear()
                    Select Case m.ServerType
                        Case 0
                            If m.Heirarchies.Count > 0 Then
                                AddHierarchies(mvarSelectedNode)
                            End If
                        Case 1
                            If m.Heirarchies.Count > 0 Then
                                AddMeasureGroups(CType(mvarSelectedNode, VisibilitySupportedNode))
                            End If
                    End Select
                End If
        End Select

    End Sub

#End Region

#End Region
#End Region
End Class
End Namespace
