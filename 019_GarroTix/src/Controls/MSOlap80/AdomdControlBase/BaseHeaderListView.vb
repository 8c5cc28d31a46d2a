' Wraps a list view inside the header panel supplied by SuperHeaderControl. Recalculate lays out
' the header through the base class, then stretches the list view over the panel rectangle that
' remains. Each list view event is wired to an overridable handler, most of them empty, so derived
' controls add behaviour by overriding them. Selection changes are turned into an
' LVSelectionChanged event that carries a single index. Display flags and node colours live in
' protected fields that the constructor fills and the read-only properties expose.
Option Explicit On 
Option Strict On

Imports System.ComponentModel
Imports GarroTix.Controls.ControlBase

#Region " Class:BaseHeaderListView (Control) "
Namespace Controls.MSOlap80.AdomdControlBase

    ''' <summary>
    ''' </summary>
    ''' <remarks></remarks>
    Public Class BaseHeaderListView
        Inherits SuperHeaderControl

#Region " Dim Declarations "

        ''' <summary>
        ''' Defaults to True in the constructor; Recalculate passes this value, not its own
        ''' argument, to the base layout, so changing the header visibility means changing this
        ''' field.
        ''' </summary>
        Protected mvarShowHeaders As Boolean
        Protected mvarShowTooltip As Boolean
        Protected mvarShowMenu As Boolean
        Protected mvarTooltip As GarroTix.Common.Tooltips
        ''' <summary>
        ''' The colour fields are set once in the constructor and nothing here changes them
        ''' afterwards, so the read-only properties return these defaults unless a derived class
        ''' assigns the fields.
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
            mvarActiveNodeBackColor = SystemColors.Highlight
            mvarActiveNodeForeColor = SystemColors.HighlightText
            mvarInActiveNodeBackColor = SystemColors.Control
            ' Color is a value type, so this copies the list view's foreground colour at
            ' construction; a later change to ListViewControl.ForeColor is not reflected here.
            mvarInActiveNodeForeColor = Me.ListViewControl.ForeColor
            ' Reading Handle creates the list view's native window if it does not exist yet, so
            ' this line needs InitializeComponent to have run first and set ListViewControl.
            mvarTooltip = New GarroTix.Common.Tooltips(Me.ListViewControl.Handle.ToInt32, "", False)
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
            ' mvarPanelRect is filled by the base Recalculate call just above, so the list takes
            ' exactly the area left for it; a panel rectangle at (0, 20) sized 300 by 180 places
            ' the list at (0, 20) with that size. The Nothing check covers any layout pass made
            ' while ListViewControl is not set.
            If Not ListViewControl Is Nothing Then
                ListViewControl.Location = New Point(mvarPanelRect.Left, mvarPanelRect.Top)
                ListViewControl.Size = New Size(mvarPanelRect.Width, mvarPanelRect.Height)
            End If
        End Sub


#End Region

#Region " Functions - Protected "

        ''' <summary>
        ''' Raised with the index of the first selected item whenever the selection changes and at
        ''' least one item is still selected.
        ''' </summary>
        Public Event LVSelectionChanged As SelectionChangedHandler

        Protected Overridable Sub OnListViewSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewControl.SelectedIndexChanged
            'Get the selected index
            Dim LVSelectedIndex As Integer = -1
            ' Item(0) throws when nothing is selected, for example while the previous item is
            ' being deselected; the exception is swallowed and the index stays -1, so no event is
            ' raised for that change.
            Try
                LVSelectedIndex = ListView.SelectedIndices.Item(0)
            Catch ex As Exception
            End Try
            'Fire the event
            Try
                ' Exceptions thrown by LVSelectionChanged subscribers are swallowed here too, so a
                ' failing subscriber does not escape into the list view's event dispatch.
                If LVSelectedIndex <> -1 Then
                    RaiseEvent LVSelectionChanged(LVSelectedIndex)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' The handlers below are hooks: Handles wires each base method to ListViewControl, and an
        ''' override in a derived class runs through that same wiring, so the override should not
        ''' add its own Handles clause or it would be called twice.
        ''' </summary>
        Protected Overridable Sub OnListViewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ListViewControl.KeyDown
        End Sub

        Protected Overridable Sub OnListViewKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles ListViewControl.KeyPress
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

        Protected Overridable Sub OnListViewControlDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewControl.DoubleClick

        End Sub

        Protected Overridable Sub OnListViewAfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles ListViewControl.AfterLabelEdit

        End Sub
        Protected Overridable Sub OnListViewBeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles ListViewControl.BeforeLabelEdit

        End Sub

        ''' <summary>
        ''' GetItemAt finds the item under the point, and the Bounds test then returns it only if
        ''' the point lies inside the item's full bounds, otherwise Nothing; a point (10, 40)
        ''' against an item bounded by (0, 32, 200, 16) returns the item.
        ''' </summary>
        Protected Overridable Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As ListViewItem
            Dim myNode As ListViewItem
            Dim pt As Point
            Dim r As Rectangle
            myNode = ListViewControl.GetItemAt(x, y)
            If Not myNode Is Nothing Then
                pt = New Point
                pt.X = x
                pt.Y = y
                r = myNode.Bounds
                If r.Contains(pt) Then
                    Return myNode
                End If
            End If
            Return Nothing
        End Function


#End Region

#Region " Functions - Public "
        ''' <summary>
        ''' Does nothing here; calling Save has an effect only through a derived override.
        ''' </summary>
        Overridable Sub Save()
            'Default behaviour
        End Sub
#End Region

#Region " Properties "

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

        ''' <summary>
        ''' Exposes the inner list view itself, so callers can change its items and settings
        ''' directly; OnListViewSelectionChanged reads the selection through this property.
        ''' </summary>
        Public ReadOnly Property ListView() As ListView
            Get
                Return ListViewControl
            End Get
        End Property

#End Region

    End Class
End Namespace
#End Region
