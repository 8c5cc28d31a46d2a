' Base panel for a tree view that keeps display flags, a tooltip helper and two colour pairs used
' to mark one selected node. Recalculate runs the base layout with the stored header flag, then
' fits TreeViewControl to mvarPanelRect. Each tree event is wired to an empty overridable handler,
' except focus gain and loss, which repaint the selected node. PaintSelectedNode uses the active
' colours while the tree has focus and the inactive ones otherwise, and it acts only once
' mvarSelectedNode has been assigned. Colour properties are read-only, so their values change only
' through the protected fields.
Imports System.ComponentModel

Namespace Controls.ControlBase
Public Class BaseHeaderTreeView
    Protected mvarShowHeaders, mvarShowTooltip, mvarShowMenu As Boolean 'local copies
    ''' <summary>
    ''' Declared for subclasses; the shown code never reads or sets it.
    ''' </summary>
    Protected mvarIsDummyExpanded As Boolean
    ''' <summary>
    ''' Stays Nothing until assigned, and while Nothing, PaintSelectedNode leaves every node's
    ''' colours alone.
    ''' </summary>
    Protected mvarSelectedNode As TreeNode
    Protected mvarSelectedNodes As ArrayList
    Protected mvarTooltip As GarroTix.Common.Tooltips
    Protected mvarActiveNodeBackColor, mvarActiveNodeForeColor, mvarInActiveNodeBackColor, mvarInActiveNodeForeColor As System.Drawing.Color

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mvarShowHeaders = True
        mvarShowTooltip = True
        mvarShowMenu = True

        ' Built after InitializeComponent because it reads TreeViewControl.Handle, which needs the
        ' tree to exist.
        mvarTooltip = New GarroTix.Common.Tooltips(TreeViewControl.Handle.ToInt32, "", False)
        mvarActiveNodeBackColor = System.Drawing.SystemColors.Highlight
        mvarActiveNodeForeColor = System.Drawing.SystemColors.HighlightText
        mvarInActiveNodeBackColor = System.Drawing.Color.Yellow
        ' Taken once here, so later changes to the tree's ForeColor do not update the inactive
        ' colour.
        mvarInActiveNodeForeColor = TreeViewControl.ForeColor
    End Sub

    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        Call MyBase.Recalculate(mvarShowHeaders)
        ' When TreeViewControl is Nothing, only the base layout runs.
        If TreeViewControl IsNot Nothing Then
            TreeViewControl.Location = New System.Drawing.Point(mvarPanelRect.Left, mvarPanelRect.Top)
            TreeViewControl.Size = New System.Drawing.Size(mvarPanelRect.Width, mvarPanelRect.Height)
        End If
    End Sub

    Protected Overridable Sub OnTreeViewAfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles TreeViewControl.AfterLabelEdit
    End Sub
    Protected Overridable Sub OnTreeViewBeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles TreeViewControl.BeforeLabelEdit
    End Sub
    Protected Overridable Sub OnTreeViewAfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterExpand
    End Sub
    Protected Overridable Sub OnTreeViewAfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterCollapse
    End Sub
    Protected Overridable Sub OnTreeViewAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeViewControl.AfterSelect
    End Sub
    Protected Overridable Sub OnTreeViewBeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewControl.BeforeCollapse
    End Sub
    Protected Overridable Sub OnTreeViewBeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeViewControl.BeforeExpand
    End Sub
    Protected Overridable Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseDown
    End Sub
    Protected Overridable Sub OnTreeViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseUp
    End Sub
    Protected Overridable Sub OnTreeViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeViewControl.MouseMove
    End Sub
    Protected Overridable Sub OnTreeViewGotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewControl.GotFocus
        ' Gaining or losing focus switches the selected node between the active and inactive
        ' colour pairs.
        Call PaintSelectedNode()
    End Sub
    Protected Overridable Sub OnTreeViewLostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewControl.LostFocus
        Call PaintSelectedNode()
    End Sub
    Protected Overridable Sub OnTreeViewMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewControl.MouseLeave
    End Sub
    Protected Overridable Sub OnTreeViewItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles TreeViewControl.ItemDrag
    End Sub
    Protected Overridable Sub OnTreeViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewControl.DoubleClick
    End Sub
    ''' <summary>
    ''' Coordinates are in the tree's client space, as used by GetNodeAt and TreeNode.Bounds.
    ''' </summary>
    Protected Overridable Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.TreeNode
        Dim CurrentNode As TreeNode = TreeViewControl.GetNodeAt(x, y)
        If CurrentNode IsNot Nothing Then
            Dim ClientPoint As Point
            ClientPoint.X = x
            ClientPoint.Y = y

            Dim NodeBounds As Rectangle = CurrentNode.Bounds
            ' A node found by GetNodeAt is returned only if the point lies in its Bounds; for
            ' example, with Bounds spanning X 40 to 100, a point at x 150 gives Nothing.
            If NodeBounds.Contains(ClientPoint) Then
                Return CurrentNode
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Read-only: a caller cannot set the selection through this property, only read
    ''' mvarSelectedNode.
    ''' </summary>
    <CategoryAttribute("GarroTix")> _
    Public Overridable ReadOnly Property SelectedNode() As System.Windows.Forms.TreeNode
        Get
            SelectedNode = mvarSelectedNode
        End Get
    End Property
    ''' <summary>
    ''' The colour properties are shown under the GarroTix category in the property grid but can
    ''' only be changed through the protected fields.
    ''' </summary>
    <CategoryAttribute("GarroTix")> _
    Public Overridable ReadOnly Property ActiveNodeBackColor() As System.Drawing.Color
        Get
            ActiveNodeBackColor = mvarActiveNodeBackColor
        End Get
    End Property
    <CategoryAttribute("GarroTix")> _
    Public Overridable ReadOnly Property ActiveNodeForeColor() As System.Drawing.Color
        Get
            ActiveNodeForeColor = mvarActiveNodeForeColor
        End Get
    End Property
    <CategoryAttribute("GarroTix")> _
    Public Overridable ReadOnly Property InActiveNodeBackColor() As System.Drawing.Color
        Get
            InActiveNodeBackColor = mvarInActiveNodeBackColor
        End Get
    End Property
    <CategoryAttribute("GarroTix")> _
    Public Overridable ReadOnly Property InActiveNodeForeColor() As System.Drawing.Color
        Get
            InActiveNodeForeColor = mvarInActiveNodeForeColor
        End Get
    End Property

    Protected Overridable Sub PaintSelectedNode()
        If mvarSelectedNode IsNot Nothing Then
            ' Focused decides the pair: Highlight on HighlightText by default with focus, yellow
            ' behind the tree's starting ForeColor without it.
            If TreeViewControl.Focused Then
                mvarSelectedNode.BackColor = mvarActiveNodeBackColor
                mvarSelectedNode.ForeColor = mvarActiveNodeForeColor
            Else
                mvarSelectedNode.BackColor = mvarInActiveNodeBackColor
                mvarSelectedNode.ForeColor = mvarInActiveNodeForeColor
            End If
        End If
    End Sub
End Class
End Namespace
