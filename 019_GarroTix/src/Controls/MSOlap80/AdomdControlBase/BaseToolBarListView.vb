' Base user control that pairs a toolbar strip, a title label and a list view, and gives derived
' controls empty, overridable hooks for the list view's keyboard, mouse, drag and label-edit
' events. Each hook is bound with Handles, so a subclass only overrides one to receive that event.
' Display state lives in protected fields behind properties, and the tooltip flag follows the
' hosting form when that form's direct base is MainFormBase. A private recursive walk clears Tag
' values through the toolbar's menu tree and discards any exception.
Imports System
Imports System.Drawing


Namespace Controls.MSOlap80.AdomdControlBase
Public Class BaseToolBarListView
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Derived classes can write these fields directly; doing so bypasses the ShowHeaders setter,
    ''' so the toolbar's visibility is not updated.
    ''' </summary>
    Protected mvarShowHeaders As Boolean = True
    Protected mvarShowTooltip As Boolean = True
    Protected mvarShowMenu As Boolean = True
    ''' <summary>
    ''' Created in the constructor, so every instance built through New has a tooltip helper.
    ''' </summary>
    Protected mvarTooltip As GarroTix.Common.Tooltips
    Protected mvarActiveNodeBackColor As Color = SystemColors.Highlight
    Protected mvarActiveNodeForeColor As Color = SystemColors.HighlightText
    Protected mvarInActiveNodeBackColor As Color = SystemColors.Control
    ''' <summary>
    ''' Has no initializer because the constructor copies its value from the list view's fore
    ''' colour.
    ''' </summary>
    Protected mvarInActiveNodeForeColor As Color

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Comes after InitializeComponent, which the designer comment says is required, so that
        ' the list view this colour is read from has been set up.
        mvarInActiveNodeForeColor = ListViewControl.ForeColor
        mvarTooltip = New GarroTix.Common.Tooltips
    End Sub
    ''' <summary>
    ''' The base class reacts to none of these events. A subclass overrides the matching hook
    ''' instead of adding its own handler.
    ''' </summary>
    Protected Overridable Sub OnListViewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListViewControl.KeyDown
        'Virtual no-op
    End Sub
    Protected Overridable Sub OnListViewKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ListViewControl.KeyPress
        'Virtual no-op
    End Sub
    Protected Overridable Sub OnListViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseDown
        'Virtual no-op
    End Sub
    Protected Overridable Sub OnListViewMouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewControl.MouseEnter
        'Virtual no-op
    End Sub
    Protected Overridable Sub OnListViewMouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewControl.MouseHover
        'Virtual no-op
    End Sub
    Protected Overridable Sub OnListViewMouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles ListViewControl.MouseLeave
        'Virtual no-op
    End Sub
    Protected Overridable Sub OnListViewMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseMove
        'Virtual no-op
    End Sub
    Protected Overridable Sub OnListViewMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewControl.MouseUp
        'Virtual no-op
    End Sub
    Protected Overridable Sub OnListViewDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewControl.DragDrop
        'Virtual no-op
    End Sub
    Protected Overridable Sub OnListViewDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewControl.DragEnter
        'Virtual no-op
    End Sub
    Protected Overridable Sub OnListViewDragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DragLeave
        'Virtual no-op
    End Sub
    Protected Overridable Sub OnListViewDragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListViewControl.DragOver
        'Virtual no-op
    End Sub
    Protected Overridable Sub OnListViewtemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ListViewControl.ItemDrag
        'Virtual no-op
    End Sub
    Protected Overridable Sub OnListViewControlDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.DoubleClick
        'Virtual no-op
    End Sub
    Protected Overridable Sub OnListViewAfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles ListViewControl.AfterLabelEdit
    End Sub
    Protected Overridable Sub OnListViewBeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles ListViewControl.BeforeLabelEdit
    End Sub


    ''' <summary>
    ''' Returns an item only if the point lies inside that item's Bounds. Example: with Bounds at X
    ''' 0, Y 0, width 100, height 17, the point (50, 8) returns the item. The point (100, 8) yields
    ''' Nothing, because Rectangle.Contains excludes the right and bottom edges.
    ''' </summary>
    Protected Overridable Function NodeHitTest(ByVal x As Integer, ByVal y As Integer) As System.Windows.Forms.ListViewItem
        Dim myListViewItem As System.Windows.Forms.ListViewItem
        myListViewItem = Me.ListViewControl.GetItemAt(x, y)
        If Not myListViewItem Is Nothing Then
            Dim myPoint As Point
            myPoint = New Point
            myPoint.X = x : myPoint.Y = y
            If myListViewItem.Bounds.Contains(myPoint) Then
                Return myListViewItem
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Visits only the top-level items of ToolStripGeneral and recurses into menu items and
    ''' drop-down buttons that have children. Every top-level Tag is set to Nothing. Any exception
    ''' is swallowed, so a failure partway leaves the remaining items untouched.
    ''' </summary>
    Private Sub RemoveHandlersForToolBar()
        Try
            If Not (Me.ToolStripGeneral Is Nothing) AndAlso (Me.ToolStripGeneral.Items.Count > 0) Then
                For Each toolstripitem As ToolStripItem In Me.ToolStripGeneral.Items
                    ' The comparison is by exact type. A subclass of ToolStripMenuItem or
                    ' ToolStripDropDownButton matches neither branch, so its children are skipped,
                    ' although its own Tag is still cleared below.
                    If (toolstripitem.GetType Is GetType(ToolStripMenuItem)) Then
                        If (DirectCast(toolstripitem, ToolStripMenuItem).DropDownItems.Count > 0) Then
                            Me.RemoveHandlersForMenuItem(DirectCast(toolstripitem, ToolStripMenuItem))
                        End If ' If (DirectCast(toolstripitem, ToolStripMenuItem).DropDownItems.Count > 0) 
                    ElseIf (toolstripitem.GetType Is GetType(ToolStripDropDownButton)) Then
                        If (DirectCast(toolstripitem, ToolStripDropDownButton).DropDownItems.Count > 0) Then
                            Me.RemoveHandlersForDropDownButton(DirectCast(toolstripitem, ToolStripDropDownButton))
                        End If ' If (DirectCast(toolstripitem, ToolStripDropDownButton).DropDownItems.Count > 0) 

                    End If
                    If Not (toolstripitem.Tag Is Nothing) Then
                        toolstripitem.Tag = Nothing
                    End If ' If Not (toolstripitem.Tag Is Nothing) 
                Next
            End If ' If (ToolStripGeneral.Items.Count > 0) 
        Catch exp As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the Tag on each direct child and recurses into child menu items that have children.
    ''' The button's own Tag is cleared only when it has children, as the caller also requires.
    ''' </summary>
    Private Sub RemoveHandlersForDropDownButton(ByRef MyMenuItem As ToolStripDropDownButton)
        Try

            If (MyMenuItem.DropDownItems.Count > 0) Then
                For Each toolstripitem As ToolStripItem In MyMenuItem.DropDownItems
                    If (toolstripitem.GetType Is GetType(ToolStripMenuItem)) AndAlso (DirectCast(toolstripitem, ToolStripMenuItem).DropDownItems.Count > 0) Then
                        Me.RemoveHandlersForMenuItem(DirectCast(toolstripitem, ToolStripMenuItem))
                    End If ' If (DirectCast(toolstripitem, ToolStripMenuItem).DropDownItems.Count > 0) 
                    If Not (toolstripitem.Tag Is Nothing) Then
                        toolstripitem.Tag = Nothing
                    End If ' If Not (toolstripitem.Tag Is Nothing) 
                Next

                If Not (MyMenuItem.Tag Is Nothing) Then
                    MyMenuItem.Tag = Nothing
                End If ' If Not (MyMenuItem.Tag Is Nothing) 
            End If ' If (MyMenuItem.DropDownItems.Count > 0)
        Catch exp As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Works depth-first. Example with File &gt; Recent &gt; a.txt: File's loop recurses into
    ''' Recent, which clears a.txt's Tag and then Recent's Tag. File's loop then clears Recent's Tag
    ''' again, and finally File's own Tag is cleared.
    ''' </summary>
    Private Sub RemoveHandlersForMenuItem(ByRef MyMenuItem As ToolStripMenuItem)
        Try

            If (MyMenuItem.DropDownItems.Count > 0) Then
                For Each toolstripitem As ToolStripItem In MyMenuItem.DropDownItems
                    If (toolstripitem.GetType Is GetType(ToolStripMenuItem)) AndAlso (DirectCast(toolstripitem, ToolStripMenuItem).DropDownItems.Count > 0) Then
                        Me.RemoveHandlersForMenuItem(DirectCast(toolstripitem, ToolStripMenuItem))
                    End If ' If (DirectCast(toolstripitem, ToolStripMenuItem).DropDownItems.Count > 0) 
                    If Not (toolstripitem.Tag Is Nothing) Then
                        toolstripitem.Tag = Nothing
                    End If ' If Not (toolstripitem.Tag Is Nothing) 
                Next

                If Not (MyMenuItem.Tag Is Nothing) Then
                    MyMenuItem.Tag = Nothing
                End If ' If Not (MyMenuItem.Tag Is Nothing) 
                ' Only menu items that have children reach this detach; leaf items reached through
                ' the loop are not passed to RemoveHandler.
                RemoveHandler MyMenuItem.Click, AddressOf OnRemoveHandlerForMenuItem
            End If ' If (MyMenuItem.DropDownItems.Count > 0)
        Catch exp As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Empty method whose only use here is as the delegate passed to RemoveHandler above.
    ''' </summary>
    Private Sub OnRemoveHandlerForMenuItem(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
    ''' <summary>
    ''' Save, PreparePopupMenu and InitialiseControlState do nothing here and are not called
    ''' anywhere in this class; derived controls supply their behaviour.
    ''' </summary>
    Public Overridable Sub Save()
        'Virtual Sub
    End Sub
    Public Overridable Sub PreparePopupMenu()
        'No op virtual method
    End Sub
    Public Overridable Sub InitialiseControlState()
        'No op 
    End Sub
    ''' <summary>
    ''' The four colour properties are read-only, so their values change only through the protected
    ''' fields.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("GarroTix")> _
    Public Overridable ReadOnly Property ActiveNodeBackColor() As Color
        Get
            Return Me.mvarActiveNodeBackColor
        End Get

    End Property
    <System.ComponentModel.CategoryAttribute("GarroTix")> _
    Public Overridable ReadOnly Property ActiveNodeForeColor() As Color
        Get
            Return Me.mvarActiveNodeForeColor
        End Get

    End Property
    <System.ComponentModel.CategoryAttribute("GarroTix")> _
    Public Overridable ReadOnly Property InActiveNodeBackColor() As Color
        Get
            Return Me.mvarInActiveNodeBackColor
        End Get

    End Property
    <System.ComponentModel.CategoryAttribute("GarroTix")> _
    Public Overridable ReadOnly Property InActiveNodeForeColor() As Color
        Get
            Return Me.mvarInActiveNodeForeColor
        End Get

    End Property
    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return Me.mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            ' The early exit means Visible is written only when the flag actually changes. If the
            ' toolbar's visibility was altered elsewhere, assigning the current value does not
            ' resync it.
            If (Me.mvarShowHeaders = Value) Then
                Exit Property
            Else
                Me.mvarShowHeaders = Value
            End If
            Me.ToolStripGeneral.Visible = Me.mvarShowHeaders
        End Set
    End Property
    ''' <summary>
    ''' Only stores the flag; nothing in this class reads it.
    ''' </summary>
    Public Overridable Property ShowMenu() As Boolean
        Get
            Return Me.mvarShowMenu
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarShowMenu = Value
        End Set
    End Property
    Public Overridable Property ShowToolTip() As Boolean
        Get
            ' With no top-level control, such as before the control is placed on a form, the
            ' getter returns the locally stored value.
            If Not (Me.TopLevelControl Is Nothing) Then
                ' Only the form type's immediate base type is compared, so a form derived from
                ' MainFormBase through another class keeps the local value. When the check
                ' matches, the form's setting overwrites the field, replacing anything set through
                ' the setter.
                If Me.TopLevelControl.GetType.BaseType Is GetType(GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase) Then
                    Me.mvarShowTooltip = DirectCast(Me.TopLevelControl, GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase).ShowToolTip
                End If ' If Me.TopLevelControl.GetType.BaseType Is GetType(MainFormBase) Then
            End If ' If Not (Me.TopLevelControl is Nothing) Then
            Return Me.mvarShowTooltip
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarShowTooltip = Value
        End Set
    End Property
    ''' <summary>
    ''' Caption is stored in the title label's Text rather than in a field, so it always shows what
    ''' the label displays.
    ''' </summary>
    Public Overridable Property Caption() As String
        Get
            Return Me.SHTitle.Text
        End Get
        Set(ByVal Value As String)
            Me.SHTitle.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' Empty and private, so derived classes cannot hook list view resizing through it.
    ''' </summary>
    Private Sub ListViewControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewControl.Resize
    End Sub
End Class
End Namespace
