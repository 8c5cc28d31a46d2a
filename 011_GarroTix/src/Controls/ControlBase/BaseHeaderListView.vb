' Hosts a list view inside a header panel. The constructor sets default flags and node colors and
' attaches a tooltip to the list view's window. Recalculate lets the base lay out the panel, then
' stretches the list view over mvarPanelRect. A set of empty overridable handlers passes the list
' view's events to subclasses, and NodeHitTest and Save are hooks for derived controls. The four
' node color properties expose the constructor's colors as read-only, so subclasses change them
' through the protected fields.
Namespace Controls.ControlBase
Public Class BaseHeaderListView

#Region "Protected Data Members"

    ''' <summary>
    ''' These flags all start True in the constructor, and mvarShowHeaders is the value Recalculate
    ''' hands to the base layout.
    ''' </summary>
    Protected mvarShowHeaders As Boolean
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean
    Protected mvarTooltip As GarroTix.Common.Tooltips

#End Region

#Region "Protected Data Members"

    ''' <summary>
    ''' Outside code can only read the active and inactive node colors, so derived classes set them
    ''' through these protected fields.
    ''' </summary>
    Protected mvarActiveNodeBackColor As Color
    Protected mvarActiveNodeForeColor As Color
    Protected mvarInActiveNodeBackColor As Color
    Protected mvarInActiveNodeForeColor As Color

#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        mvarShowHeaders = True
        mvarShowTooltip = True
        mvarShowMenu = True

        mvarActiveNodeBackColor = SystemColors.Highlight
        mvarActiveNodeForeColor = SystemColors.HighlightText
        mvarInActiveNodeBackColor = SystemColors.Control
        ' This takes whatever ForeColor the list view has after InitializeComponent, so this
        ' default follows that control rather than a system color.
        mvarInActiveNodeForeColor = ListViewControl.ForeColor

        ' This must come after InitializeComponent because it uses ListViewControl, and reading
        ' Handle forces the list view's window handle to be created here in the constructor.
        mvarTooltip = New GarroTix.Common.Tooltips(ListViewControl.Handle.ToInt32, "", False)

    End Sub
#End Region

#Region "Ovverided Methods"

    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        Dim SystemPoint As System.Drawing.Point
        Dim SystemSize As System.Drawing.Size

        ' The stored mvarShowHeaders flag is passed instead of the MyShowHeaders argument, and the
        ' base call runs before mvarPanelRect is read, so the sizing below uses whatever that call
        ' left in it.
        MyBase.Recalculate(mvarShowHeaders)

        SystemPoint = New System.Drawing.Point(mvarPanelRect.Left, mvarPanelRect.Top)
        SystemSize = New System.Drawing.Size(mvarPanelRect.Width, mvarPanelRect.Height)

        ' If ListViewControl is Nothing, only the base layout happens.
        If Not ListViewControl Is Nothing Then
            ListViewControl.Location = SystemPoint
            ListViewControl.Size = SystemSize
        End If

    End Sub

    'Event Handlers
    Protected Overridable Sub OnListViewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListViewControl.KeyDown
    End Sub
    ''' <summary>
    ''' These handlers, from KeyDown above onward, are empty hooks wired with Handles on
    ''' ListViewControl; an override in a derived class runs on the event without its own Handles
    ''' clause, and adding one there would make it run twice.
    ''' </summary>
    Protected Overridable Sub OnListViewKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ListViewControl.KeyPress
    End Sub
    Protected Overridable Sub OnListViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
    End Sub
    Protected Overridable Sub OnListViewMouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.MouseEnter
    End Sub
    Protected Overridable Sub OnListViewMouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.MouseHover
    End Sub
    Protected Overridable Sub OnListViewMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.MouseLeave
    End Sub
    Protected Overridable Sub OnListViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseMove
    End Sub
    Protected Overridable Sub OnListViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseUp
    End Sub
    Protected Overridable Sub OnListViewDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewControl.DragDrop
    End Sub
    Protected Overridable Sub OnListViewDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewControl.DragEnter
    End Sub
    Protected Overridable Sub OnListViewDragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DragLeave
    End Sub
    Protected Overridable Sub OnListViewDragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewControl.DragOver
    End Sub
    Protected Overridable Sub OnListViewtemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ListViewControl.ItemDrag
    End Sub
    Protected Overridable Sub OnListViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DoubleClick
    End Sub
    Protected Overridable Sub OnListViewAfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles ListViewControl.AfterLabelEdit
    End Sub
    Protected Overridable Sub OnListViewBeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles ListViewControl.BeforeLabelEdit
    End Sub

#End Region

#Region "Overridable Methods"

    ''' <summary>
    ''' Returns the item under (x, y) in list view client coordinates only when the point also lies
    ''' inside that item's Bounds, and Nothing otherwise; for example, Bounds with Top 32 and Height
    ''' 16 match y from 32 to 47, since Rectangle.Contains excludes the bottom and right edges.
    ''' </summary>
    Protected Overridable Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.ListViewItem
        Dim myRectangle As Rectangle
        Dim myPoint As Point
        Dim myItem As System.Windows.Forms.ListViewItem

        myItem = ListViewControl.GetItemAt(x, y)

        If Not myItem Is Nothing Then
            myPoint = New Point
            myPoint.X = x
            myPoint.Y = y

            myRectangle = myItem.Bounds

            If myRectangle.Contains(myPoint) Then
                Return myItem
            End If
        End If

        Return Nothing
    End Function

#End Region

#Region "Overridable Methods"
    ''' <summary>
    ''' This does nothing here, so any saving behavior comes from a derived control's override.
    ''' </summary>
    Public Overridable Sub Save()
    End Sub
#End Region

#Region "Overridable Properties"
    ''' <summary>
    ''' The Category attribute groups these read-only colors under GarroTix in the property grid.
    ''' </summary>
    <System.ComponentModel.Category("GarroTix")> _
    Overridable ReadOnly Property ActiveNodeBackColor() As System.Drawing.Color
        Get
            Return mvarActiveNodeBackColor
        End Get
    End Property
    <System.ComponentModel.Category("GarroTix")> _
    Overridable ReadOnly Property ActiveNodeForeColor() As System.Drawing.Color
        Get
            Return mvarActiveNodeForeColor
        End Get
    End Property
    <System.ComponentModel.Category("GarroTix")> _
    Overridable ReadOnly Property InActiveNodeBackColor() As System.Drawing.Color
        Get
            Return mvarInActiveNodeBackColor
        End Get
    End Property
    <System.ComponentModel.Category("GarroTix")> _
    Overridable ReadOnly Property InActiveNodeForeColor() As System.Drawing.Color
        Get
            Return mvarInActiveNodeForeColor
        End Get
    End Property
#End Region

End Class
End Namespace
