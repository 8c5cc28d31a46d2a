' Tears down a tree-view control that is a subclass of DimensionAllSource, and defines the
' context-menu captions and fields it uses. On disposal it first walks every tree node and menu
' item recursively, setting each Tag to Nothing. It then empties the node and menu collections,
' disposes the designer container and finally hands off to the base class. Every cleanup helper
' swallows its own exceptions, so a failure partway through cannot stop disposal.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.Tooltips

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap.GarroTixAdomdServer
Imports GarroTix.Orion
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports GarroTix.Controls

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDimensionSource
    Inherits GarroTix.Controls.MSOlap80.InteropAdomd.DimensionAllSource

#Region "Events"
    Public Event PropertyChanged As PropertyChangeHandler
    Public Event PropertyChangedImportLocal As PropertyImportLocalHandler
    Public Event UseDimensionMeasureCompatibilityChanged(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

#Region "Private variables and consts"

#Region "Consts"
    ''' <summary>
    ''' Declared with Dim at class level, which makes it Private; it sits in the Consts region but
    ''' is a mutable reference field, not a constant.
    ''' </summary>
    Dim mvarQueryDesigner As QueryDesigner
    ''' <summary>
    ''' The bracketed form in which MDX names the measures dimension, suitable for string comparison
    ''' against member or hierarchy names.
    ''' </summary>
    Private Const TOKEN_MEASURES_IN_BRACKETS As String = "[Measures]"

#Region "Pop up menu consts"

    ''' <summary>
    ''' In Windows Forms menu text, an ampersand marks the next letter as the item's access key and
    ''' is not displayed, so "Cu&amp;t" shows as "Cut" with T underlined.
    ''' </summary>
    Private Const POPUP_MENU_CUT As String = "Cu&t"
    Private Const POPUP_MENU_COPY As String = "Cop&y"
    Private Const POPUP_MENU_PASTE As String = "&Paste"
    Private Const POPUP_MENU_DELETE As String = "&Delete"
    Private Const POPUP_MENU_EDIT As String = "Edit"
    Private Const POPUP_MENU_PROPERTIES As String = "Properties"
    Private Const POPUP_MENU_REFRESH As String = "Refresh"
    Private Const POPUP_MENU_SEARCH_MEMBERS As String = "Find members..."

    ''' <summary>
    ''' The captions from here on contain no ampersand, so items built from them get no access key.
    ''' </summary>
    Private Const POPUP_MENU_CLEAR As String = "Clear"
    Private Const POPUP_MENU_ADD_TO_ROWS As String = "Add Item To Row Area"
    Private Const POPUP_MENU_ADD_TO_COLUMNS As String = "Add Item To Column Area"
    Private Const POPUP_MENU_ADD_TO_FILTER As String = "Add Item To Filter Area"
    Private Const POPUP_MENU_ADD_TO_DATA As String = "Add Item To Measure Area"
    Private Const POPUP_MENU_ADD_TO_MEMBER_PROPERTIES As String = "Add Item To Member Property Area"
    Private Const POPUP_MENU_ADD_MEMBERS As String = "Add Members to"
    Private Const POPUP_MENU_ADD_MEMBERS_TO_ROWS As String = "Row Area"
    Private Const POPUP_MENU_ADD_MEMBERS_TO_COLUMNS As String = "Column Area"
    Private Const POPUP_MENU_ADD_MEMBERS_TO_FILTER As String = "Filter Area"
    Private Const POPUP_MENU_CLEAR_ROWS As String = "Clear Row data"
    Private Const POPUP_MENU_CLEAR_COLUMNS As String = "Clear Column data"
    Private Const POPUP_MENU_CLEAR_FILTER As String = "Clear Filter data"
    Private Const POPUP_MENU_CLEAR_DATA As String = "Clear Measure data"
    Private Const POPUP_MENU_CLEAR_MEMBER_PROPERTY As String = "Clear Member Property data"
    Private Const POPUP_MENU_CREATE_MEASURE_GROUP As String = "Create new group..."
    Private Const POPUP_MENU_CREATE_MEASURE As String = "Create calculated measure..."
    Private Const POPUP_MENU_VIEW_KPIS As String = "Browse KPIs"
    Private Const POPUP_MENU_CREATE_MEMBER As String = "Create calculated member..."
    Private Const POPUP_MENU_CREATE_SET As String = "Create calculated set..."
    Private Const POPUP_MENU_CREATE_NAMED_SET_GROUP As String = "Create named set group..."
    Private Const POPUP_MENU_CREATE_NAMED_SET As String = "Create named set..."
#End Region 'End of Popup Menu constants

#End Region   'End of Consts


#Region "Vars"
    Public finder As FrmFind
    Private mvarNameToFind As String

    Private WaitToClearClear As Boolean

    Private mvarCPParentForm As FormQueryDesignerSource

#End Region  'End of Vars

#End Region 'End of Private variables and consts

    ''' <summary>
    ''' InitializeComponent does not create any of these items, so each stays Nothing until other
    ''' code assigns it; because they are declared WithEvents, any Handles clause for a field
    ''' attaches when the field is assigned.
    ''' </summary>
    Friend WithEvents menuCut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuEdit As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuRefresh As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSearchMembers As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuClear As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClearCache As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClearMember As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuOlapAddToColumns As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOlapAddToRows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOlapAddToFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOlapAddToMeasures As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOlapAddToMemberProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOlapAddMembers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOlapAddMembersToColumns As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOlapAddMembersToRows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOlapAddMembersToFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClearColumns As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClearRows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClearFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClearMeasures As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuClearMemberProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCreateMeasureGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCreateMeasure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuViewKPIs As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuCreateNamedSetGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCreateNamedSet As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCreateInnerQueryGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCreateInnerQuery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCreateCalculatedMember As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCreateCalculatedSet As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents MenuImport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuExportMaster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuExportLocal As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuImportMaster As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuImportLocal As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents menuFind As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCubeViews As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSort As System.Windows.Forms.ToolStripMenuItem

    'Component overrides dispose to clean up component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally guarantees MyBase.Dispose runs even if any of the cleanup below throws.
        Try
            ' Managed cleanup happens only when disposing is True, that is, when called through
            ' Dispose() rather than from a finalizer.
            If disposing Then
                ' Tags are cleared before Nodes.Clear because once the collection is emptied the
                ' recursive walk would have nothing left to visit.
                If Not Me.TreeViewControl Is Nothing Then
                    If Me.TreeViewControl.Nodes.Count > 0 Then
                        RemoveReferenceForTreeView()
                        Me.TreeViewControl.Nodes.Clear()
                    End If
                End If

                If Not Me.PopupMenu Is Nothing Then
                    If Me.PopupMenu.Items.Count > 0 Then
                        RemoveHandlersForMenu()
                    End If
                    ' This repeats the top-level Tag clearing in its own Try, so if
                    ' RemoveHandlersForMenu stopped partway and swallowed the error, the remaining
                    ' top-level tags are still released and the Clear below still runs.
                    Try
                        If Me.PopupMenu.Items.Count > 0 Then
                            For Each i As System.Windows.Forms.ToolStripItem In Me.PopupMenu.Items
                                If Not i.Tag Is Nothing Then
                                    i.Tag = Nothing
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        'This is just cleanup code, if it fails there is no harm is leaking some memory, so DO NOT throw an error
                    End Try
                    If Me.PopupMenu.Items.Count > 0 Then
                        Me.PopupMenu.Items.Clear()
                    End If
                End If

                ' PopupMenu was constructed with components as its container, so disposing the
                ' container also disposes the menu strip.
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            ' The base class gets its Dispose call on both the disposing and finalizer paths,
            ' after this class's own cleanup.
            MyBase.Dispose(disposing)

        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(components)
        Me.SuspendLayout()
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(153, 26)
        '
        'QueryDesignerDimensionSource
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "QueryDesignerDimensionSource"
        Me.Controls.SetChildIndex(Me.TreeViewControl, 0)
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Created in InitializeComponent with components as its owning container; Dispose reads it to
    ''' reach the menu items.
    ''' </summary>
    Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip


    ''' <summary>
    ''' Walks only the top level of PopupMenu, sending each item that has drop-down children into
    ''' the recursive helper, then clears the item's own Tag. Any exception ends the walk silently.
    ''' </summary>
    Private Sub RemoveHandlersForMenu()
        Try
            If Not Me.PopupMenu Is Nothing Then
                If Me.PopupMenu.Items.Count > 0 Then
                    For Each i As System.Windows.Forms.ToolStripItem In Me.PopupMenu.Items
                        ' The exact-type test excludes separators, other ToolStripItem kinds and
                        ' any class derived from ToolStripMenuItem, so those are never recursed
                        ' into, though their Tag is still cleared below.
                        If i.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                            Dim x As System.Windows.Forms.ToolStripMenuItem
                            x = DirectCast(i, System.Windows.Forms.ToolStripMenuItem)
                            If x.DropDownItems.Count > 0 Then
                                RemoveHandlersForMenuItem(DirectCast(i, System.Windows.Forms.ToolStripMenuItem))
                            End If
                        End If

                        If Not i.Tag Is Nothing Then
                            i.Tag = Nothing
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first: each child with its own children is processed before that child's Tag is
    ''' cleared, so the deepest items are released first. The item passed in does not have its own
    ''' Tag cleared here; the caller's loop does that after this returns.
    ''' </summary>
    Private Sub RemoveHandlersForMenuItem(ByRef MyMenuItem As System.Windows.Forms.ToolStripMenuItem)
        'This is confusing, RemoveHandlersForMenuItem is a recursive method
        'It is first called from the controoleve, in which case MyMenuItem can
        'be any enabled sub menu.
        'When is called from within it self it accepts as a parameter the actual
        'object who's items we are going to examine for submenus.
        Try
            ' Items without drop-down children fall through untouched, which also means
            ' RemoveHandler below is never run for leaf items.
            If MyMenuItem.DropDownItems.Count > 0 Then
                For Each i As System.Windows.Forms.ToolStripItem In MyMenuItem.DropDownItems
                    If i.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                        If DirectCast(i, System.Windows.Forms.ToolStripMenuItem).DropDownItems.Count > 0 Then
                            RemoveHandlersForMenuItem(DirectCast(i, System.Windows.Forms.ToolStripMenuItem))
                        End If
                    End If
                    If Not i.Tag Is Nothing Then
                        i.Tag = Nothing
                    End If
                Next

                ' Runs only after every child has been visited; removing a handler that was never
                ' attached has no effect in VB, so this is harmless when nothing was wired.
                RemoveHandler MyMenuItem.Click, AddressOf OnRemoveHandlerForMenuItem
            End If
        Catch ex As Exception
            'If these handlers cannot be removed, I don not care, go on, do not throw errors
        End Try
    End Sub

    ''' <summary>
    ''' Has no body; RemoveHandler above uses it only to name the delegate to detach, which must
    ''' match the method that was attached for the removal to take effect.
    ''' </summary>
    Private Sub OnRemoveHandlerForMenuItem(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' For a tree Root &gt; A &gt; A1, the loop visits Root and calls the overload, which clears
    ''' A1, then A, then Root, leaves first. Root's Tag is then already Nothing when this loop
    ''' reaches its own check.
    ''' </summary>
    Private Sub RemoveReferenceForTreeView()
        Try
            If Not Me.TreeViewControl Is Nothing Then
                If Me.TreeViewControl.Nodes.Count > 0 Then
                    ' Only Tag is changed while iterating, never the Nodes collection itself, so
                    ' the For Each enumeration remains valid.
                    For Each n As System.Windows.Forms.TreeNode In Me.TreeViewControl.Nodes
                        If n.Nodes.Count > 0 Then
                            RemoveReferenceForTreeView(n)
                        End If
                        If Not n.Tag Is Nothing Then
                            n.Tag = Nothing
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Overload taking a node; it clears the Tags of all descendants and then the node's own Tag,
    ''' but only when the node has children, because leaf nodes are handled by the caller's loop.
    ''' </summary>
    Private Sub RemoveReferenceForTreeView(ByRef MyTreeNode As System.Windows.Forms.TreeNode)
        Try
            If MyTreeNode.Nodes.Count > 0 Then
                For Each n As System.Windows.Forms.TreeNode In MyTreeNode.Nodes
                    If n.Nodes.Count > 0 Then
                        RemoveReferenceForTreeView(n)
                    End If
                    If Not n.Tag Is Nothing Then
                        n.Tag = Nothing
                    End If
                Next
                ' The parent's Tag is cleared last so its children are released before it; the
                ' caller's later check on the same node then finds Nothing and skips.
                If Not MyTreeNode.Tag Is Nothing Then
                    MyTreeNode.Tag = Nothing
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
