' Stacks header bars over a user control's content and routes mouse input to them. Recalculate
' turns the client area, less the four offsets and a one-pixel border ring, into mvarHeadersRect,
' mvarPanelRect and each header's DrawBounds. OnPaint and HeaderAt read only those stored bounds,
' so every change to geometry goes through Relayout, which recalculates and then repaints. The
' collection's Inserted, Removed and Cleared events reach this control through the WithEvents
' field, where each header's PropertyChanged is hooked or unhooked. Mouse down and move pass
' through overridable DoMouseDown and DoMouseMove, which raise the header events or swap the
' tooltip.
Imports System.ComponentModel
Namespace Controls.ControlBase
''' <summary>
''' A user control with a stack of SuperHeader bars on top of its content. Recalculate places
''' the headers (when shown) and leaves the rest, less the control offsets and the border, in
''' mvarPanelRect, where derived controls put their tree, list or grid. Clicks on a header raise
''' HeaderClick / HeaderDoubleClick, clicks on a busy marker BusyClick, and a right click opens
''' the header's popup menu.
''' </summary>
<Designer(GetType(SuperHeaderControlDesigner))> _
Public Class SuperHeaderControl
    Inherits UserControl
    Implements IControlOffset, IDrawBorder

    ''' <summary>
    ''' Handlers receive the sender by reference, plus a SuperHeaderClickEventArgs built from the
    ''' header under the pointer and the click position in control coordinates.
    ''' </summary>
    Public Delegate Sub SuperHeaderClickHandler(ByRef Sender As Object, ByVal e As SuperHeaderClickEventArgs)

    Public Event HeaderClick As SuperHeaderClickHandler
    Public Event HeaderDoubleClick As SuperHeaderClickHandler
    Public Event BusyClick As SuperHeaderClickHandler
    ''' <summary>
    ''' Raised only through OnSelectionChanged, which derived controls call; nothing in this class
    ''' raises it by itself.
    ''' </summary>
    Public Event SelectionChanged As EventHandler

    ''' <summary>
    ''' WithEvents lets the Handles clauses further down receive Inserted, Removed and Cleared from
    ''' whatever collection this field holds; the constructor assigns it.
    ''' </summary>
    Protected WithEvents mvarSuperHeaders As SuperHeaderCollection
    ''' <summary>
    ''' Output of Recalculate: the area below the last header, in client coordinates, with zero
    ''' height when the headers fill the whole area.
    ''' </summary>
    Protected mvarPanelRect As Rectangle
    Protected mvarHeadersRect As Rectangle
    ''' <summary>
    ''' Holds the last value passed to Recalculate; while it is False, OnPaint draws no header and
    ''' HeaderAt finds none.
    ''' </summary>
    Protected mvarHeadersShown As Boolean = True
    Protected mvarDrawBorder As Boolean
    Protected mvarDrawBorderColor As Color = SystemColors.ControlDark
    Protected mvarControlTopOffset As Integer
    Protected mvarControlBottomOffset As Integer
    Protected mvarControlLeftOffset As Integer
    Protected mvarControlRightOffset As Integer

    Public Sub New()
        MyBase.New()
        ' UserPaint with AllPaintingInWmPaint and DoubleBuffer paints headers and border in one
        ' buffered pass with no separate background erase; ResizeRedraw repaints the whole control
        ' on every size change.
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
        ' Created before any layout runs, so the collection handlers and Recalculate find a
        ' collection in place.
        mvarSuperHeaders = New SuperHeaderCollection()
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Content serialization makes the designer save the headers held in the collection, since the
    ''' property itself is read-only.
    ''' </summary>
    <Category("SuperHeaderControl"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property SuperHeaders() As SuperHeaderCollection
        Get
            Return mvarSuperHeaders
        End Get
    End Property

    ''' <summary>
    ''' Hidden from the property grid because it is computed; it is only as current as the last
    ''' Recalculate.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property PanelRect() As Rectangle
        Get
            Return mvarPanelRect
        End Get
    End Property

    <Category("SuperHeaderControl")> _
    Public Property DrawBorder() As Boolean Implements IDrawBorder.DrawBorder
        Get
            Return mvarDrawBorder
        End Get
        Set(ByVal Value As Boolean)
            mvarDrawBorder = Value
            ' The border changes geometry, because Recalculate shrinks the area by one pixel on
            ' each side for it, so a full relayout is needed and not just a repaint.
            Relayout()
        End Set
    End Property

    <Category("SuperHeaderControl")> _
    Public Property DrawBorderColor() As Color Implements IDrawBorder.DrawBorderColor
        Get
            Return mvarDrawBorderColor
        End Get
        Set(ByVal Value As Color)
            mvarDrawBorderColor = Value
            ' Colour alone moves nothing, so a repaint is enough.
            Invalidate()
        End Set
    End Property

    <Category("SuperHeaderControl")> _
    Public Property ControlTopOffset() As Integer Implements IControlOffset.ControlTopOffset
        Get
            Return mvarControlTopOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlTopOffset = Value
            ' An offset moves where the headers and panel start; for example, a top offset of 10
            ' pushes the first header down 10 pixels and shortens the panel by the same amount.
            Relayout()
        End Set
    End Property

    <Category("SuperHeaderControl")> _
    Public Property ControlBottomOffset() As Integer Implements IControlOffset.ControlBottomOffset
        Get
            Return mvarControlBottomOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlBottomOffset = Value
            Relayout()
        End Set
    End Property

    <Category("SuperHeaderControl")> _
    Public Property ControlLeftOffset() As Integer Implements IControlOffset.ControlLeftOffset
        Get
            Return mvarControlLeftOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlLeftOffset = Value
            Relayout()
        End Set
    End Property

    <Category("SuperHeaderControl")> _
    Public Property ControlRightOffset() As Integer Implements IControlOffset.ControlRightOffset
        Get
            Return mvarControlRightOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlRightOffset = Value
            Relayout()
        End Set
    End Property

#End Region

#Region "Layout and painting"

    ''' <summary>
    ''' The rectangles must be recomputed before the repaint that reads them.
    ''' </summary>
    Private Sub Relayout()
        Recalculate()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Places the headers one under the other at the top of the client area, each as high as
    ''' its text and image need, and leaves the rest in mvarPanelRect. With MyShowHeaders False
    ''' the headers get empty bounds and the panel takes the whole area.
    ''' </summary>
    Protected Overridable Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        ' Relayout and OnLayout both call this with the default True, so code that hides the
        ' headers must call Recalculate(False) again after any later relayout.
        mvarHeadersShown = MyShowHeaders
        Dim client As Rectangle = ClientRectangle
        ' Example: a 200x100 client with top offset 10, the other offsets 0 and the border on
        ' gives (0,10,200,90), which Inflate(-1,-1) turns into (1,11,198,88). Max(0, ...) keeps
        ' width and height from going negative when the offsets exceed the client size.
        Dim area As New Rectangle(client.X + mvarControlLeftOffset, client.Y + mvarControlTopOffset, _
            System.Math.Max(0, client.Width - mvarControlLeftOffset - mvarControlRightOffset), _
            System.Math.Max(0, client.Height - mvarControlTopOffset - mvarControlBottomOffset))
        If mvarDrawBorder Then area.Inflate(-1, -1)
        Dim top As Integer = area.Y
        If Not mvarSuperHeaders Is Nothing Then
            For Each header As SuperHeader In mvarSuperHeaders
                If MyShowHeaders Then
                    ' Each header is at least its font height plus 6. With font height 13 and
                    ' GetTextHeight 15 a header is Max(15,19)=19 high, so two headers end at
                    ' 11+38=49, giving HeadersRect (1,11,198,38) and PanelRect (1,49,198,50).
                    Dim height As Integer = System.Math.Max(header.GetTextHeight(), header.Font.Height + 6)
                    header.DrawBounds = New Rectangle(area.X, top, area.Width, height)
                    top += height
                Else
                    ' Zero-size bounds make HeaderAt and OnPaint pass the header by, and because
                    ' top stays at area.Y the panel receives the whole area.
                    header.DrawBounds = New Rectangle(area.X, area.Y, 0, 0)
                End If
            Next
        End If
        mvarHeadersRect = New Rectangle(area.X, area.Y, area.Width, top - area.Y)
        ' Max(0, ...) keeps the panel height non-negative when the headers are taller than the
        ' area.
        mvarPanelRect = New Rectangle(area.X, top, area.Width, System.Math.Max(0, area.Bottom - top))
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If mvarHeadersShown AndAlso Not mvarSuperHeaders Is Nothing Then
            For Each header As SuperHeader In mvarSuperHeaders
                ' The size test also skips headers that Recalculate(False) collapsed to zero size.
                If header.DrawBounds.Width > 0 AndAlso header.DrawBounds.Height > 0 Then header.InvokePaint(e)
            Next
        End If
        If mvarDrawBorder Then
            Using borderPen As New Pen(mvarDrawBorderColor)
                ' The rectangle is drawn on the offset area, not the inflated one, so it fills
                ' exactly the one-pixel ring that Recalculate left free; the -1 is needed because
                ' DrawRectangle covers width+1 by height+1 pixels.
                e.Graphics.DrawRectangle(borderPen, mvarControlLeftOffset, mvarControlTopOffset, _
                    Width - mvarControlLeftOffset - mvarControlRightOffset - 1, Height - mvarControlTopOffset - mvarControlBottomOffset - 1)
            End Using
        End If
    End Sub

    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
        ' The rectangles are refreshed before the base raises Layout, so Layout handlers see the
        ' current PanelRect.
        Recalculate()
        MyBase.OnLayout(e)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' A new size changes the area the headers and panel are cut from, so the rectangles are
        ' rebuilt before the repaint.
        Relayout()
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        ' A font change can change the header heights that Recalculate derives from text and font.
        Relayout()
    End Sub

#End Region

#Region "Headers and mouse"

    Private Sub OnHeaderInserted(ByVal MyIndex As Integer, ByVal MyHeader As SuperHeader) Handles mvarSuperHeaders.Inserted
        ' Once hooked, any property change on a header relayouts the control, for example a longer
        ' text that changes GetTextHeight.
        AddHandler MyHeader.PropertyChanged, AddressOf OnHeaderPropertyChanged
        Relayout()
    End Sub

    Private Sub OnHeaderRemoved(ByVal MyIndex As Integer, ByVal MyHeader As SuperHeader) Handles mvarSuperHeaders.Removed
        ' This pairs with the AddHandler in OnHeaderInserted, so a removed header no longer
        ' relayouts this control.
        RemoveHandler MyHeader.PropertyChanged, AddressOf OnHeaderPropertyChanged
        Relayout()
    End Sub

    Private Sub OnHeadersCleared() Handles mvarSuperHeaders.Cleared
        ' CollectionBase.Clear raises only the completion hook and no Removed for each header, so
        ' this handler only relayouts.
        Relayout()
    End Sub

    ''' <summary>
    ''' Every property id triggers a relayout; none is filtered out.
    ''' </summary>
    Private Sub OnHeaderPropertyChanged(ByVal MyHeader As SuperHeader, ByVal MyProperty As Integer, ByVal MyOldValue As Object)
        Relayout()
    End Sub

    ''' <summary>
    ''' The header whose bounds contain the point, or Nothing.
    ''' </summary>
    Public Function HeaderAt(ByVal MyPoint As Point) As SuperHeader
        If Not mvarHeadersShown Then Return Nothing
        For Each header As SuperHeader In mvarSuperHeaders
            ' The first header in collection order wins; Recalculate stacks the headers without
            ' overlap, so at most one contains a given point.
            If header.DrawBounds.Contains(MyPoint) Then Return header
        Next
        Return Nothing
    End Function

    Friend Overridable Sub DoMouseDown(ByVal e As MouseEventArgs)
        Dim header As SuperHeader = HeaderAt(New Point(e.X, e.Y))
        If header Is Nothing Then Exit Sub
        Dim args As New SuperHeaderClickEventArgs(header, e.X, e.Y)
        ' The busy marker is tested first, so a click on it with any button raises only BusyClick.
        If header.ShowBusy AndAlso header.Busybounds.Contains(e.X, e.Y) Then
            RaiseEvent BusyClick(Me, args)
        ElseIf e.Button = MouseButtons.Right Then
            ' A right click never raises HeaderClick, and a popup menu with no items is not shown.
            If header.PopupMenu.Items.Count > 0 Then header.PopupMenu.Show(Me, e.X, e.Y)
        ElseIf e.Clicks > 1 Then
            ' A double click arrives as two mouse downs: the first has Clicks 1 and raises
            ' HeaderClick, and the second has Clicks 2 and raises HeaderDoubleClick.
            RaiseEvent HeaderDoubleClick(Me, args)
        Else
            RaiseEvent HeaderClick(Me, args)
        End If
    End Sub

    Friend Overridable Sub DoMouseMove(ByVal e As MouseEventArgs)
        Dim header As SuperHeader = HeaderAt(New Point(e.X, e.Y))
        If header Is Nothing OrElse String.IsNullOrEmpty(header.ToolTip) Then Exit Sub
        ' SetToolTip is called only when the text differs, so moving within one header does not
        ' reset the tip on every mouse move.
        If Not mvarHeaderTip.GetToolTip(Me) = header.ToolTip Then mvarHeaderTip.SetToolTip(Me, header.ToolTip)
    End Sub

    ''' <summary>
    ''' A single ToolTip serves the whole control, and its text is swapped to the header under the
    ''' pointer.
    ''' </summary>
    Private ReadOnly mvarHeaderTip As New ToolTip()

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' The base call comes first, so MouseDown subscribers run before the header events;
        ' derived controls change this handling by overriding DoMouseDown.
        DoMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        DoMouseMove(e)
    End Sub

    ''' <summary>
    ''' Protected Friend lets derived controls and other types in the assembly raise
    ''' SelectionChanged.
    ''' </summary>
    Protected Friend Overridable Sub OnSelectionChanged(ByVal e As EventArgs)
        RaiseEvent SelectionChanged(Me, e)
    End Sub

#End Region

End Class

''' <summary>
''' The headers of a SuperHeaderControl, top to bottom.
''' </summary>
Public Class SuperHeaderCollection
    Inherits CollectionBase

    ''' <summary>
    ''' These events are raised from the CollectionBase completion hooks, after the list has
    ''' changed, so handlers see the new contents.
    ''' </summary>
    Public Event Cleared As SuperHeaderCollectionClear
    Public Event Inserted As SuperHeaderCollectionChange
    Public Event Removed As SuperHeaderCollectionChange

    Public Function Add(ByVal MyHeader As SuperHeader) As Integer
        List.Add(MyHeader)
        ' List.Add appends, so the new header's index is Count - 1; the add also runs
        ' OnInsertComplete and raises Inserted.
        Return List.Count - 1
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyHeader As SuperHeader)
        List.Insert(MyIndex, MyHeader)
    End Sub

    Public Sub Remove(ByVal MyHeader As SuperHeader)
        ' CollectionBase throws when asked to remove an item that is not in the list, so the
        ' Contains check turns that case into a no-op.
        If List.Contains(MyHeader) Then List.Remove(MyHeader)
    End Sub

    Public Function Contains(ByVal MyHeader As SuperHeader) As Boolean
        Return List.Contains(MyHeader)
    End Function

    Public Function IndexOf(ByVal MyHeader As SuperHeader) As Integer
        Return List.IndexOf(MyHeader)
    End Function

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As SuperHeader
        Get
            ' An index outside 0..Count-1 throws, as the underlying list does.
            Return CType(List(MyIndex), SuperHeader)
        End Get
    End Property

    Protected Overrides Sub OnClearComplete()
        RaiseEvent Cleared()
    End Sub

    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Inserted(index, CType(value, SuperHeader))
    End Sub

    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent Removed(index, CType(value, SuperHeader))
    End Sub

End Class
End Namespace
