' Hosts TreeViewControl inside the panel rectangle that the base Recalculate works out, with the
' header, tooltip and menu flags all switched on at construction and a tooltip attached to the
' tree's window. Each tree event handled here (label edit, expand, collapse, select, mouse, focus,
' drag) is wired through Handles to an empty overridable method, so subclasses add behaviour by
' overriding rather than by attaching handlers. NodeHitTest turns mouse coordinates into a node
' only when they fall on that node's label. SelectedNode exposes the stored mvarSelectedNode, and
' Save is an empty overridable hook.
Imports GarroTix.Common
Imports System.ComponentModel

Namespace Controls.MSOlap80.AdomdControlBase
Partial Public Class BaseHeaderTree

    ''' <summary>
    ''' Display flags; the constructor sets all three to True, and Recalculate passes
    ''' mvarShowHeaders to the base layout.
    ''' </summary>
    Protected mvarShowHeaders As Boolean
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean

    Protected mvarIsDummyExpanded As Boolean
    ''' <summary>
    ''' Backs the SelectedNode property, which returns this field and does not read the tree's own
    ''' SelectedNode.
    ''' </summary>
    Protected mvarSelectedNode As System.Windows.Forms.TreeNode
    ''' <summary>
    ''' Tooltip object created in the constructor against the tree's window handle.
    ''' </summary>
    Protected mvarTooltip As GarroTix.Common.Tooltips

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        Me.mvarShowHeaders = True
        Me.mvarShowTooltip = True
        Me.mvarShowMenu = True

        ' Must come after InitializeComponent, which creates TreeViewControl; reading Handle
        ' forces the tree's native window to exist, and the handle is passed on as a 32-bit
        ' integer.
        mvarTooltip = New GarroTix.Common.Tooltips(Me.TreeViewControl.Handle.ToInt32, "", False)

    End Sub

    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)

        ' The argument is not used; the stored header flag decides how the base class lays out
        ' mvarPanelRect.
        MyBase.Recalculate(Me.mvarShowHeaders)
        If Not Me.TreeViewControl Is Nothing Then
            ' The tree fills the panel rectangle exactly: a rectangle at (0, 20) sized 200 by 180
            ' puts the tree at (0, 20) with size 200 by 180.
            Me.TreeViewControl.Location = New Point(Me.mvarPanelRect.Left, Me.mvarPanelRect.Top)
            Me.TreeViewControl.Size = New Size(Me.mvarPanelRect.Width, Me.mvarPanelRect.Height)
        End If
    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTreeViewAfterLabelEdit( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) _
        Handles TreeViewControl.AfterLabelEdit
    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTreeViewBeforeLabelEdit( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) _
        Handles TreeViewControl.BeforeLabelEdit
    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTreeViewAfterExpand( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) _
        Handles TreeViewControl.AfterExpand

    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTreeViewAfterCollapse( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) _
        Handles TreeViewControl.AfterCollapse

    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTreeViewAfterSelect( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) _
        Handles TreeViewControl.AfterSelect

    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTreeViewBeforeCollapse( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) _
        Handles TreeViewControl.BeforeCollapse

    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTreeViewBeforeExpand( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) _
        Handles TreeViewControl.BeforeExpand

    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTreeViewMouseDown( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles TreeViewControl.MouseDown

    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTreeViewMouseUp( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles TreeViewControl.MouseUp

    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTreeViewMouseMove( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
        Handles TreeViewControl.MouseMove

    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTreeViewGotFocus( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles TreeViewControl.GotFocus

    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTreeViewLostFocus( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles TreeViewControl.LostFocus

    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTreeViewMouseLeave( _
        ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles TreeViewControl.MouseLeave

    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Sub OnTreeViewItemDrag( _
        ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) _
        Handles TreeViewControl.ItemDrag

    End Sub
    '-------------------------------------------------------------------------------
    Protected Overridable Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As TreeNode

        Dim MyNode As TreeNode
        Dim ClickPoint As Point
        Dim RectNode As Rectangle

        ' Nothing here means no node lies at the point, for example below the last node, and the
        ' function returns Nothing.
        MyNode = Me.TreeViewControl.GetNodeAt(x, y)

        If Not MyNode Is Nothing Then
            ClickPoint = New Point()
            ClickPoint.X = x
            ClickPoint.Y = y
            RectNode = MyNode.Bounds()
            ' GetNodeAt may report a node for a point outside its label, so Bounds limits hits to
            ' the label rectangle. With a label spanning x 40 to 100, a click at x 10 on the same
            ' row returns Nothing.
            If RectNode.Contains(ClickPoint) Then
                Return MyNode
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Returns mvarSelectedNode as stored by this class or a subclass, not the TreeView's current
    ''' selection.
    ''' </summary>
    Public Overridable ReadOnly Property SelectedNode() As System.Windows.Forms.TreeNode
        Get
            Return mvarSelectedNode
        End Get
    End Property
    ''' <summary>
    ''' Does nothing in this class; it is overridable so subclasses supply the behaviour.
    ''' </summary>
    Public Overridable Sub Save()

    End Sub

End Class
End Namespace
