' Mouse handlers on the tree view drive a context menu for the solution tree. MouseDown clears the
' old highlight, hit-tests and selects the node under the pointer, and rebuilds PopupMenu from a
' fixed set of shared menu items chosen by the full type name of the node's Tag. It also enables
' or disables those items from the tagged object's MDX command text and collection counts. MouseUp
' then either opens the designer or editor document for the node stored by MouseDown (left button)
' or shows the menu MouseDown just built (right button), so it relies on MouseDown having run
' first. MouseMove keeps one shared tooltip in step with the node under the pointer, and the menu
' Click handlers forward to parameterless action methods, except Properties, which dispatches on
' the tag's type itself.
Imports System.ComponentModel

Imports SAS = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.DockingManager

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class ObjectExplorer
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

#Region " Components "

#End Region

#Region " Public "
    '''<summary>
    '''Handles the MouseDown event of the treeview control: Builds the context menu
    '''and selects the item under the mouse.
    '''</summary>
    Protected Overrides Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        'Delete the mark from the old selected item.
        If Not mvarSelectedNode Is Nothing Then
            ' Puts the previously marked node back to the tree's own colors so that at most one
            ' node looks marked. Clearing the field means a click that misses every node leaves
            ' MouseUp's left-button branch with nothing to open.
            mvarSelectedNode.BackColor = Me.TreeViewControl.BackColor
            mvarSelectedNode.ForeColor = Me.TreeViewControl.ForeColor
            mvarSelectedNode = Nothing
        End If

        ' The same menu item objects are reused for every node type, so the popup and both
        ' submenus are emptied on each press and rebuilt only for the node clicked now.
        Me.PopupMenu.Items.Clear()
        Me.MenuAdd.DropDownItems.Clear()
        Me.MenuClear.DropDownItems.Clear()

        'Get the item at the mouse position.
        Dim node As TreeNode = Me.NodeHitTest(e.X, e.Y)
        ' A press on empty space leaves the menu empty, so MouseUp returns without showing
        ' anything. The repaint still runs with no stored node, and SetEditionRestrictions2 is
        ' skipped by this early return.
        If node Is Nothing Then
            PaintSelectedNode()
            Return
        End If

        ' An untagged node has no object to dispatch on, and calling GetType on Nothing would
        ' throw. It is handled like a miss: the node is not stored and the menu stays empty.
        If node.Tag Is Nothing Then
            PaintSelectedNode()
            Return
        End If

        ' Show the item's menu.
        Me.TreeViewControl.SelectedNode = node
        ' Stored before PaintSelectedNode so the new node gets the mark; MouseUp and the menu
        ' handlers later act on this node.
        mvarSelectedNode = node
        PaintSelectedNode()
        ' Matching is by exact full type name, so a subclass of one of these types, or a type
        ' whose namespace changes, falls through every Case and gets an empty menu.
        Select Case node.Tag.GetType.FullName

            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Projects"
                PopupMenu.Items.Add(Me.MenuNewProject)
                PopupMenu.Items.Add(Me.MenuExistingProject)

            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project"
                PopupMenu.Items.Add(Me.MenuNewSolution)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuRename)
                PopupMenu.Items.Add(Me.MenuDelete)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuProperties)

            ' A Solutions collection node adds no items, so a right-click on it shows no menu.
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solutions"

            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution"
                ' Here MenuAdd becomes a submenu holding the new designer, new editor and existing
                ' item entries. Its dropdown was cleared above, so nothing from an earlier node
                ' remains.
                MenuAdd.DropDownItems.Add(Me.MenuNewDesignerItem)
                MenuAdd.DropDownItems.Add(Me.MenuNewEditorItem)
                MenuAdd.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)
                MenuAdd.DropDownItems.Add(Me.MenuNewExistingItem)
                PopupMenu.Items.Add(MenuAdd)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuRename)
                PopupMenu.Items.Add(Me.MenuDelete)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuProperties)

            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigners"
                PopupMenu.Items.Add(Me.MenuNewDesignerItem)

            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditors"
                PopupMenu.Items.Add(Me.MenuNewEditorItem)

            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner"
                ' Enabled flags are reset first because the shared items keep their state between
                ' clicks. Without the reset, Execute would stay enabled after clicking a designer
                ' with a command and then one whose MdxCommand is "".
                Me.MenuExecuteItem.Enabled = False
                Me.MenuNewQueryParameter.Enabled = False
                Me.MenuClearInternalQueries.Enabled = False
                Me.MenuClearParameters.Enabled = False
                ' An empty MdxCommand disables both Execute and New Parameter. Clear Internal
                ' Queries and Clear Parameters are enabled only when their collections hold at
                ' least one entry.
                If CType(node.Tag, SAS.QueryDesigner).MdxCommand <> "" Then
                    Me.MenuExecuteItem.Enabled = True
                    Me.MenuNewQueryParameter.Enabled = True
                End If
                If CType(node.Tag, SAS.QueryDesigner).QueryHistories.Count > 0 Then
                    Me.MenuClearInternalQueries.Enabled = True
                End If
                If CType(node.Tag, SAS.QueryDesigner).QueryParameters.Count > 0 Then
                    Me.MenuClearParameters.Enabled = True
                End If

                ' MenuViewItem is shared by designers, editors and histories, so its text and
                ' image are rewritten in every case that shows it.
                Me.MenuViewItem.Text = "View Designer"
                Me.MenuViewItem.ImageIndex = 104
                PopupMenu.Items.Add(Me.MenuViewItem)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuExecuteItem)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                ' For a designer, the Add submenu holds only New Parameter, while the Clear
                ' submenu groups both clear actions.
                MenuAdd.DropDownItems.Add(Me.MenuNewQueryParameter)
                MenuClear.DropDownItems.Add(Me.MenuClearInternalQueries)
                MenuClear.DropDownItems.Add(Me.MenuClearParameters)
                PopupMenu.Items.Add(Me.MenuAdd)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuClear)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuRename)
                PopupMenu.Items.Add(Me.MenuDelete)
                PopupMenu.Items.Add(Me.MenuSaveAs)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuProperties)

            ' Same rules as the designer case, but the view item reads "View Editor" and the state
            ' comes from the QueryEditor object.
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor"
                Me.MenuExecuteItem.Enabled = False
                Me.MenuNewQueryParameter.Enabled = False
                Me.MenuClearInternalQueries.Enabled = False
                Me.MenuClearParameters.Enabled = False
                If CType(node.Tag, SAS.QueryEditor).MdxCommand <> "" Then
                    Me.MenuExecuteItem.Enabled = True
                    Me.MenuNewQueryParameter.Enabled = True
                End If
                If CType(node.Tag, SAS.QueryEditor).QueryHistories.Count > 0 Then
                    Me.MenuClearInternalQueries.Enabled = True
                End If
                If CType(node.Tag, SAS.QueryEditor).QueryParameters.Count > 0 Then
                    Me.MenuClearParameters.Enabled = True
                End If

                Me.MenuViewItem.Text = "View Editor"
                Me.MenuViewItem.ImageIndex = 105
                PopupMenu.Items.Add(Me.MenuViewItem)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuExecuteItem)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                MenuAdd.DropDownItems.Add(Me.MenuNewQueryParameter)
                MenuClear.DropDownItems.Add(Me.MenuClearInternalQueries)
                MenuClear.DropDownItems.Add(Me.MenuClearParameters)
                PopupMenu.Items.Add(Me.MenuAdd)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuClear)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuRename)
                PopupMenu.Items.Add(Me.MenuDelete)
                PopupMenu.Items.Add(Me.MenuSaveAs)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuProperties)

            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameters"
                ' Only the three items this case shows are reset; Clear Internal Queries keeps
                ' whatever state an earlier click left, but it is not added here.
                Me.MenuExecuteItem.Enabled = False
                Me.MenuNewQueryParameter.Enabled = False
                Me.MenuClearParameters.Enabled = False
                ' New Parameter depends on the owning query's command, while Execute and Clear
                ' depend on the parameter count. For example, a parent with a command and zero
                ' parameters enables New Parameter only.
                If CType(node.Tag, SAS.QueryParameters).Parent.MdxCommand <> "" Then
                    Me.MenuNewQueryParameter.Enabled = True
                End If
                If CType(node.Tag, SAS.QueryParameters).Count > 0 Then
                    Me.MenuExecuteItem.Enabled = True
                    Me.MenuClearParameters.Enabled = True
                End If
                ' For the parameter collection, the actions go straight onto the popup instead of
                ' into the Add and Clear submenus.
                PopupMenu.Items.Add(Me.MenuExecuteItem)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuClearParameters)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuNewQueryParameter)

            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter"
                Me.MenuExecuteItem.Enabled = False
                ' A single parameter can be executed only when its owner's MdxCommand is not "".
                If CType(node.Tag, SAS.QueryParameter).Parent.MdxCommand <> "" Then
                    Me.MenuExecuteItem.Enabled = True
                End If
                PopupMenu.Items.Add(Me.MenuExecuteItem)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuRename)
                PopupMenu.Items.Add(Me.MenuDelete)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuProperties)

            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories"
                ' Clear Internal Queries is enabled whenever the collection has entries. Execute
                ' is enabled once any history has a non-empty command: with commands "" then
                ' non-empty, the loop enables Execute on the second entry and stops.
                Me.MenuExecuteItem.Enabled = False
                Me.MenuClearInternalQueries.Enabled = False
                Me.MenuViewItem.Text = "View History"
                If CType(node.Tag, SAS.QueryHistories).Count > 0 Then
                    Me.MenuClearInternalQueries.Enabled = True
                    Dim o As SAS.QueryHistory
                    For Each o In CType(node.Tag, SAS.QueryHistories)
                        If o.MdxCommand <> "" Then
                            MenuExecuteItem.Enabled = True
                            Exit For
                        End If
                    Next
                End If
                Me.MenuViewItem.ImageIndex = 105
                PopupMenu.Items.Add(Me.MenuViewItem)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuExecuteItem)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuClearInternalQueries)

            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory"
                Me.MenuExecuteItem.Enabled = False
                If CType(node.Tag, SAS.QueryHistory).MdxCommand <> "" Then
                    MenuExecuteItem.Enabled = True
                End If
                ' A single history entry reuses the "View Editor" label, and Execute follows that
                ' entry's own command.
                Me.MenuViewItem.Text = "View Editor"
                Me.MenuViewItem.ImageIndex = 105
                PopupMenu.Items.Add(Me.MenuViewItem)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuExecuteItem)
                PopupMenu.Items.Add(Me.MenuRename)
                PopupMenu.Items.Add(Me.MenuDelete)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(Me.MenuProperties)

        End Select

        ' Runs after the menu and its enabled states are final, and only when a tagged node was
        ' hit, since both early returns above skip it.
        SetEditionRestrictions2()

    End Sub

    '''<summary>
    '''Handles the MouseUp event of the treeview control: views the document of
    '''the selected item with the left button, or shows the popup menu with the right button.
    '''</summary>
    Protected Overrides Sub OnTreeViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' The left button opens the document of the node stored by MouseDown. Any other button
        ' falls to the menu branch, where only the right button actually shows it.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' View the designer or editor, when the left mouse button.
            If Not mvarSelectedNode Is Nothing Then
                If Not mvarSelectedNode.Tag Is Nothing Then
                    ' The Select Case True form runs the first Case whose expression is True. The
                    ' Is GetType comparison matches the exact type only, so other tag types open
                    ' nothing.
                    Const typesel As Boolean = True
                    Select Case typesel
                        Case mvarSelectedNode.Tag.GetType Is GetType(SAS.QueryDesigner)
                            Dim designer As SAS.QueryDesigner = CType(mvarSelectedNode.Tag, SAS.QueryDesigner)
                            Dim document As GarroTix.DockingManager.DockContent = Nothing
                            ' When no document is returned, the click does nothing. Otherwise the
                            ' document is shown in the main form's docking manager and raised
                            ' above other content.
                            document = GetDesignerDocument(designer)
                            If Not document Is Nothing Then
                                document.Show(FormMain.MainForm.DockingManager)
                                CType(document, Control).BringToFront()
                            End If
                        Case mvarSelectedNode.Tag.GetType Is GetType(SAS.QueryEditor)
                            Dim editor As SAS.QueryEditor = CType(mvarSelectedNode.Tag, SAS.QueryEditor)
                            Dim document As GarroTix.DockingManager.DockContent = Nothing
                            document = GetEditorDocument(editor)
                            If Not document Is Nothing Then
                                document.Show(FormMain.MainForm.DockingManager)
                                CType(document, Control).BringToFront()
                            End If
                    End Select
                End If
            End If
        Else
            ' Shows the popup menu.
            If Me.PopupMenu.Items.Count <= 0 Then
                ' An empty menu, for example after a miss, an untagged node or a Solutions node,
                ' is never shown.
                Return
            End If
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim ptMouse As New Point(e.X, e.Y)
                ' e.X and e.Y are relative to the tree view, so they are converted to screen
                ' coordinates, which is what ContextMenuStrip.Show(Point) takes.
                Me.PopupMenu.Show(Me.TreeViewControl.PointToScreen(ptMouse))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets the shared tooltip to the ShortTooltip of the object under the pointer. It is cleared
    ''' when tooltips are switched off in the main form, when no node is hit, or when the node has
    ''' no tag.
    ''' </summary>
    Protected Overrides Sub OnTreeViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Change the Tooltip text.
        If Not FormMain.MainForm.ShowToolTip Then
            mvarTooltip.ToolTipText = ""
            Return
        End If
        Dim tooltip As String = ""
        Dim text As String = ""
        Dim node As TreeNode = NodeHitTest(e.X, e.Y)
        If node Is Nothing Then
            mvarTooltip.ToolTipText = ""
            Return
        End If
        text = node.Text
        If node.Tag Is Nothing Then
            mvarTooltip.ToolTipText = ""
            Return
        End If
        ' Exact type checks again. Tags of any other type, such as a Project or a collection,
        ' leave tooltip as "", which clears the text on the line below.
        Const typesel As Boolean = True
        Select Case typesel
            Case node.Tag.GetType Is GetType(SAS.Solution) : tooltip = CType(node.Tag, SAS.Solution).ShortTooltip
            Case node.Tag.GetType Is GetType(SAS.QueryDesigner) : tooltip = CType(node.Tag, SAS.QueryDesigner).ShortTooltip
            Case node.Tag.GetType Is GetType(SAS.QueryEditor) : tooltip = CType(node.Tag, SAS.QueryEditor).ShortTooltip
            Case node.Tag.GetType Is GetType(SAS.QueryParameter) : tooltip = CType(node.Tag, SAS.QueryParameter).ShortTooltip
            Case node.Tag.GetType Is GetType(SAS.QueryHistory) : tooltip = CType(node.Tag, SAS.QueryHistory).ShortTooltip
        End Select
        ' Skips the assignment when the text is unchanged, so moving within the same node leaves
        ' the tooltip alone instead of resetting it on every mouse move.
        If tooltip = mvarTooltip.ToolTipText Then Return
        mvarTooltip.ToolTipText = tooltip

    End Sub

#End Region

#Region " Context functions "

#Region " Projects "

    '''<summary> Creates a new <see cref="Project"/> item. </summary>
    Protected Overridable Sub OnMenuNewProject(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNewProject.Click
        ' Shown only for the Projects collection node; the handler takes no node, so CreateProject
        ' works from whatever state it reads itself.
        CreateProject()
    End Sub

#End Region

#Region " Solutions "

    '''<summary> Creates a new <see cref="Solution"/> item.</summary>
    Protected Overridable Sub OnMenuNewSolution(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNewSolution.Click
        ' Offered from a Project node's menu.
        CreateSolution()
    End Sub

#End Region

#Region " Common "

    '''<summary> Removes the selected item.</summary>
    Protected Overridable Sub OnMenuRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRemove.Click
        RemoveItem()
    End Sub

    '''<summary>
    '''Deletes the selected item.
    '''</summary>
    Protected Overridable Sub OnMenuDelete(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDelete.Click
        ' Wired to the Delete entry that MouseDown adds for projects, solutions, queries,
        ' parameters and history entries.
        DeleteItem()
    End Sub

    Protected Overridable Sub OnMenuDeleteNotOpened(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuDeleteNotOpened.Click
        DeleteNotOpenedItems()
    End Sub

    '''<summary> Renames the selected item. </summary>
    Protected Overridable Sub OnMenuRename(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRename.Click
        ' Offered for the same node types as Delete.
        RenameItem()
    End Sub

    '''<summary> Shows the properties of the selected item. </summary>
    Protected Overridable Sub OnMenuProperties(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuProperties.Click

        ' Uses the tree's SelectedNode rather than mvarSelectedNode; MouseDown sets both to the
        ' same node. A missing node or tag returns silently.
        If Me.TreeViewControl.SelectedNode Is Nothing Then
            Return
        End If
        If Me.TreeViewControl.SelectedNode.Tag Is Nothing Then
            Return
        End If
        ' Each Case casts the tag to its concrete type before calling ShowProperties.ShowProperty.
        ' Collection nodes reach Case Else and show nothing.
        Select Case Me.TreeViewControl.SelectedNode.Tag.GetType.FullName
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project"
                Dim o As SAS.Project = CType(Me.TreeViewControl.SelectedNode.Tag, SAS.Project)
                ShowProperties.ShowProperty(o)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution"
                Dim o As SAS.Solution = CType(Me.TreeViewControl.SelectedNode.Tag, SAS.Solution)
                ShowProperties.ShowProperty(o)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner"
                Dim o As SAS.QueryDesigner = CType(Me.TreeViewControl.SelectedNode.Tag, SAS.QueryDesigner)
                ShowProperties.ShowProperty(o)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor"
                Dim o As SAS.QueryEditor = CType(Me.TreeViewControl.SelectedNode.Tag, SAS.QueryEditor)
                ShowProperties.ShowProperty(o)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter"
                Dim o As SAS.QueryParameter = CType(Me.TreeViewControl.SelectedNode.Tag, SAS.QueryParameter)
                ShowProperties.ShowProperty(o)
            Case "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory"
                Dim o As SAS.QueryHistory = CType(Me.TreeViewControl.SelectedNode.Tag, SAS.QueryHistory)
                ShowProperties.ShowProperty(o)
            Case Else
                Return
        End Select

    End Sub

#End Region

#Region " Designers "

    '''<summary> Creates a new <see cref="QueryDesigner"/> item.</summary>
    Protected Overridable Sub OnMenuNewDesignerItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNewDesignerItem.Click
        ' Reached from a Solution node's Add submenu or from a QueryDesigners collection node.
        CreateQueryDesignerItem(True, False, False)
    End Sub

#End Region

#Region " Editors "

    '''<summary> Creates a new <see cref="QueryEditor"/> item.</summary>
    Protected Overridable Sub OnMenuNewEditorItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNewEditorItem.Click
        ' Reached from a Solution node's Add submenu or from a QueryEditors collection node.
        CreateQueryEditorItem(True, False)
    End Sub

    Protected Overridable Sub OnMenuNewExistingItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNewExistingItem.Click
    End Sub

#End Region

#Region " Query Parameters "

    Protected Overridable Sub OnMenuNewQueryParameter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuNewQueryParameter.Click
        ' Runs only when New Parameter was enabled by MouseDown, which requires a non-empty
        ' MdxCommand on the designer, editor, or the parameters' owner.
        CreateNewParameter()
    End Sub

#End Region

#Region " Common 2 "

    '''<summary> View the document of the selected item. </summary>
    Protected Overridable Sub OnMenuViewItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuViewItem.Click
        ' The menu route to viewing the item; a left-button release in MouseUp opens designer and
        ' editor documents directly.
        ViewItem()
    End Sub

    '''<summary> Executes the selected item. </summary>
    Protected Overridable Sub OnMenuExecuteItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuExecuteItem.Click
        ' Reachable only when MouseDown enabled Execute for the clicked node, for example a
        ' designer with a command or a parameter collection with at least one entry.
        ExecuteItem()
    End Sub

    Protected Overridable Sub OnMenuExecuteWithParameters(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuExecuteWithParameters.Click
    End Sub

    '''<summary> Loads the selected item.</summary>
    Protected Overridable Sub OnMenuLoadItem(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuLoadItem.Click
        LoadItemInWorkspace()
    End Sub

#End Region

#End Region


End Class
End Namespace
