' Wraps a tree view inside the SuperHeaderControl panel and keeps the selected node highlighted in
' a way that shows whether the tree has focus. Recalculate lays out the header through the base
' class, then stretches the tree over the rest of the panel. AfterSelect clears the colours of the
' previously recorded node and stores the new selection in mvarSelectedNode. The GotFocus and
' LostFocus handlers then repaint that stored node through PaintSelectedNode. The other tree
' events are wired to overridable handlers that are left empty for derived controls.
Option Explicit On 
Option Strict On

Imports System.ComponentModel
Imports GarroTix.Controls.ControlBase


Namespace Controls.MSOlap80.AdomdControlBase

#Region " Class:BaseHeaderTreeView (Control) "
    ''' <summary>
    ''' </summary>
    ''' <remarks></remarks>
    Public Class BaseHeaderTreeView
        Inherits SuperHeaderControl

#Region " Dim Object Variables "

        ''' <summary>
        ''' Defaults to True; Recalculate hands this field, not its own argument, to the base
        ''' layout.
        ''' </summary>
        Protected mvarShowHeaders As Boolean
        Protected mvarShowTooltip As Boolean
        Protected mvarShowMenu As Boolean
        Protected mvarIsDummyExpanded As Boolean
        ''' <summary>
        ''' The node whose colours this class manages; it is Nothing until the first AfterSelect and
        ''' is read by PaintSelectedNode and the SelectedNode property.
        ''' </summary>
        Protected mvarSelectedNode As TreeNode
        Protected mvarSelectedNodes As ArrayList
        Protected mvarTooltip As GarroTix.Common.Tooltips
        ''' <summary>
        ''' Colour pairs used by PaintSelectedNode: the active pair applies while the tree has focus
        ''' and the inactive pair applies otherwise. Both are set only in the constructor.
        ''' </summary>
        Protected mvarActiveNodeBackColor As Color
        Protected mvarActiveNodeForeColor As Color
        Protected mvarInActiveNodeBackColor As Color
        Protected mvarInActiveNodeForeColor As Color

#End Region

#Region " Initialize "

        Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call.
            mvarShowHeaders = True
            mvarShowTooltip = True
            mvarShowMenu = True
            mvarTooltip = New GarroTix.Common.Tooltips
            mvarActiveNodeBackColor = SystemColors.Highlight
            mvarActiveNodeForeColor = SystemColors.HighlightText
            ' An unfocused selection is shown on a yellow background rather than on the system
            ' control colour.
            mvarInActiveNodeBackColor = Color.Yellow
            ' This copies the tree's foreground colour once at construction, so later changes to
            ' TreeViewControl.ForeColor do not reach the inactive colour.
            mvarInActiveNodeForeColor = TreeViewControl.ForeColor
        End Sub

#End Region

#Region " Functions - Private "

        ''' <summary>
        ''' Sizes and positions child windows in the panel
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
            'Presumes mvarPanelRect is sized and windows are sized inside
            MyBase.Recalculate(mvarShowHeaders)
            ' The tree fills the rectangle left by the base layout; the Nothing check covers any
            ' layout pass made while TreeViewControl is not set.
            If Not TreeViewControl Is Nothing Then
                TreeViewControl.Location = New Point(mvarPanelRect.Left, mvarPanelRect.Top)
                TreeViewControl.Size = New Size(mvarPanelRect.Width, mvarPanelRect.Height)
            End If
        End Sub

#End Region

#Region " Functions - Protected "

        Protected Overridable Sub OnTreeViewAfterLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs) Handles TreeViewControl.AfterLabelEdit
            Dim i As Integer = 0
        End Sub

        Protected Overridable Sub OnTreeViewBeforeLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs) Handles TreeViewControl.BeforeLabelEdit

        End Sub

        ''' <summary>
        ''' Empty overridable hooks; Handles on the base method already wires an override to the
        ''' tree event, so an override should not repeat the Handles clause.
        ''' </summary>
        Protected Overridable Sub OnTreeViewAfterExpand(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TreeViewControl.AfterExpand
        End Sub

        Protected Overridable Sub OnTreeViewAfterCollapse(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TreeViewControl.AfterCollapse
        End Sub

        Protected Overridable Sub OnTreeViewAfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TreeViewControl.AfterSelect
            ' Resetting to Color.Empty makes the previous node fall back to the tree's own
            ' colours, so only one node carries the custom highlight. The new node is stored but
            ' not painted here; its colours change at the next focus change.
            If Not mvarSelectedNode Is Nothing Then
                mvarSelectedNode.BackColor = Color.Empty
                mvarSelectedNode.ForeColor = Color.Empty
            End If
            mvarSelectedNode = Me.TreeViewControl.SelectedNode
        End Sub

        Protected Overridable Sub OnTreeViewBeforeCollapse(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles TreeViewControl.BeforeCollapse
        End Sub

        Protected Overridable Sub OnTreeViewBeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles TreeViewControl.BeforeExpand

        End Sub

        Protected Overridable Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeViewControl.MouseDown
        End Sub

        Protected Overridable Sub OnTreeViewMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeViewControl.MouseUp
        End Sub

        Protected Overridable Sub OnTreeViewMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeViewControl.MouseMove
        End Sub

        Protected Overridable Sub OnTreeViewGotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TreeViewControl.GotFocus
            ' Focus changes are the points where the stored node is repainted, switching it
            ' between the active and inactive colour pairs.
            Me.PaintSelectedNode()
        End Sub

        Protected Overridable Sub OnTreeViewLostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TreeViewControl.LostFocus
            Me.PaintSelectedNode()
        End Sub

        Protected Overridable Sub OnTreeViewMouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles TreeViewControl.MouseLeave
        End Sub

        Protected Overridable Sub OnTreeViewItemDrag(ByVal sender As Object, ByVal e As ItemDragEventArgs) Handles TreeViewControl.ItemDrag
        End Sub

        Protected Overridable Sub OnTreeViewControlDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles TreeViewControl.DoubleClick

        End Sub

        Protected Overridable Sub OnTreeViewControlMouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles TreeViewControl.MouseHover
        End Sub

        Protected Overridable Sub OnTreeViewControlMouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles TreeViewControl.MouseEnter
        End Sub

        Protected Overridable Sub OnTreeViewControlMouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeViewControl.MouseDoubleClick
        End Sub

        Protected Overridable Sub OnTreeViewControlMouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TreeViewControl.MouseClick
        End Sub

        Protected Overridable Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As TreeNode
            ' Returns whatever GetNodeAt finds, or Nothing when no node is under the point; unlike
            ' the list view variant there is no extra bounds test.
            Return TreeViewControl.GetNodeAt(x, y)
        End Function

        ''' <summary>
        ''' Chooses the colour pair from TreeViewControl.Focused at the moment of the call. Called
        ''' from GotFocus the tree is focused and the Highlight pair is applied; called from
        ''' LostFocus the yellow inactive pair is applied. With no node recorded it does nothing.
        ''' </summary>
        Protected Overridable Sub PaintSelectedNode()
            If Not mvarSelectedNode Is Nothing Then
                If Me.TreeViewControl.Focused Then
                    mvarSelectedNode.BackColor = mvarActiveNodeBackColor
                    mvarSelectedNode.ForeColor = mvarActiveNodeForeColor
                Else
                    mvarSelectedNode.BackColor = mvarInActiveNodeBackColor
                    mvarSelectedNode.ForeColor = mvarInActiveNodeForeColor
                End If
            End If
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Returns the node recorded by OnTreeViewAfterSelect rather than asking the tree, so a
        ''' derived override of that handler that skips the base call leaves this value stale.
        ''' </summary>
        <Category("GarroTix")> Public Overridable ReadOnly Property SelectedNode() As TreeNode
            Get
                Return mvarSelectedNode
            End Get
        End Property

        ''' <summary>
        ''' The colour properties are read-only views of the constructor defaults; only a derived
        ''' class can change the colours, by assigning the protected fields.
        ''' </summary>
        <Category("GarroTix")> Public Overridable ReadOnly Property ActiveNodeBackColor() As Color
            Get
                Return mvarActiveNodeBackColor
            End Get
        End Property

        <Category("GarroTix")> Public Overridable ReadOnly Property ActiveNodeForeColor() As Color
            Get
                Return mvarActiveNodeForeColor
            End Get
        End Property

        <Category("GarroTix")> Public Overridable ReadOnly Property InActiveNodeBackColor() As Color
            Get
                Return mvarInActiveNodeBackColor
            End Get
        End Property

        <Category("GarroTix")> Public Overridable ReadOnly Property InActiveNodeForeColor() As Color
            Get
                Return mvarInActiveNodeForeColor
            End Get
        End Property

#End Region

    End Class
#End Region

End Namespace
