' Lays out a row or column of SmartPanelViewers inside the control and lets the user resize them
' with splitter bars between neighbours. The viewers are held in the SmartPanelGroups collection.
' Its Inserted, Removed, Clearing and Cleared events add viewers to or take them from the child
' controls, then rerun ArrangePanelGroups. ArrangePanelGroups also runs on resize, on EndInit and
' after each layout property change. It keeps one SmartPanelSplitter per gap and sizes the viewers
' with SmartPanelViewer.ShareOut. A dragged bar reports back through ResizeBarMoved, which
' rewrites the Lag of its two neighbours and arranges again, so Lag carries the sizes from one
' layout to the next.
Imports System.ComponentModel
Imports CubesPlayer.ResizeBar
Imports GarroTix.Controls.ControlBase
Namespace Controls.SmartPanel
''' <summary>
''' Shows its SmartPanelViewers side by side (LeftToRight) or one under the other (UpDown), with
''' splitter bars between them. ArrangePanelGroups shares the length out by each viewer's Lag,
''' like SmartPanelViewer.ArrangePanels does for panels.
''' </summary>
<Designer(GetType(SmartPanelGrouperDesigner))> _
Public Class SmartPanelGrouper
    Inherits UserControl
    Implements IControlOffset, IDrawBorder, ISupportInitialize, IResizeSource

    ''' <summary>
    ''' Several names are aliases with the same value, so LeftToRight and UpDown are the only
    ''' distinct members. Layout compares against LeftToRight, so any other value stacks the viewers
    ''' top to bottom.
    ''' </summary>
    Public Enum PanelDirectionEnum
        LeftToRight
        UpDown
        Horizontal = LeftToRight
        Clockwise = LeftToRight
        Clockwise0 = LeftToRight
        Vertical = UpDown
        TopToBottom = UpDown
    End Enum

    Public Event SelectionChanged As EventHandler

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive the collection's change events. It
    ''' is created in the constructor with this control as its owner.
    ''' </summary>
    Protected WithEvents mvarSmartPanelGroups As SmartPanelGroups
    Protected mvarPanelDirection As PanelDirectionEnum = PanelDirectionEnum.LeftToRight
    Protected mvarSplitterBackColor As Color = SystemColors.Control
    Protected mvarSplitterbarSize As Integer = 4
    Protected mvarDrawBorder As Boolean
    Protected mvarDrawBorderColor As Color = SystemColors.ControlDark
    Protected mvarControlTopOffset As Integer
    Protected mvarControlBottomOffset As Integer
    Protected mvarControlLeftOffset As Integer
    Protected mvarControlRightOffset As Integer
    ''' <summary>
    ''' True between BeginInit and EndInit. While it is set, ArrangePanelGroups returns at once, so
    ''' many properties can be set with just one layout at the end.
    ''' </summary>
    Protected mvarInitialising As Boolean
    ''' <summary>
    ''' Bar i sits between viewer i and viewer i + 1, and ResizeBarMoved relies on that when it
    ''' looks a bar up by its index. Only ArrangePanelGroups creates, adds, removes and disposes
    ''' bars.
    ''' </summary>
    Private ReadOnly mvarSplitters As New List(Of SmartPanelSplitter)

    Public Sub New()
        MyBase.New()
        ' Double-buffered user painting, with a full repaint whenever the control is resized.
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
        mvarSmartPanelGroups = New SmartPanelGroups(Me)
    End Sub

    <Category("SmartPanelGrouper"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property SmartPanelGroups() As SmartPanelGroups
        Get
            Return mvarSmartPanelGroups
        End Get
    End Property

    <Category("SmartPanelGrouper")> _
    Public Property PanelDirection() As PanelDirectionEnum
        Get
            Return mvarPanelDirection
        End Get
        Set(ByVal Value As PanelDirectionEnum)
            mvarPanelDirection = Value
            ArrangePanelGroups()
        End Set
    End Property

    <Category("SmartPanelGrouper")> _
    Public Property SplitterBackColor() As Color
        Get
            Return mvarSplitterBackColor
        End Get
        Set(ByVal Value As Color)
            mvarSplitterBackColor = Value
            ' Recolours the existing bars; bars created later take the colour from the field.
            For Each bar As SmartPanelSplitter In mvarSplitters
                bar.BackColor = Value
            Next
        End Set
    End Property

    <Category("SmartPanelGrouper")> _
    Public Property SplitterbarSize() As Integer
        Get
            Return mvarSplitterbarSize
        End Get
        Set(ByVal Value As Integer)
            ' Clamped to at least one pixel, so 0 or -3 become 1.
            mvarSplitterbarSize = System.Math.Max(1, Value)
            ArrangePanelGroups()
        End Set
    End Property

    <Category("SmartPanelGrouper")> _
    Public Property DrawBorder() As Boolean Implements IDrawBorder.DrawBorder
        Get
            Return mvarDrawBorder
        End Get
        Set(ByVal Value As Boolean)
            mvarDrawBorder = Value
            ArrangePanelGroups()
        End Set
    End Property

    <Category("SmartPanelGrouper")> _
    Public Property DrawBorderColor() As Color Implements IDrawBorder.DrawBorderColor
        Get
            Return mvarDrawBorderColor
        End Get
        Set(ByVal Value As Color)
            mvarDrawBorderColor = Value
            Invalidate()
        End Set
    End Property

    <Category("SmartPanelGrouper")> _
    Public Property ControlTopOffset() As Integer Implements IControlOffset.ControlTopOffset
        Get
            Return mvarControlTopOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlTopOffset = Value
            ArrangePanelGroups()
        End Set
    End Property

    <Category("SmartPanelGrouper")> _
    Public Property ControlBottomOffset() As Integer Implements IControlOffset.ControlBottomOffset
        Get
            Return mvarControlBottomOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlBottomOffset = Value
            ArrangePanelGroups()
        End Set
    End Property

    <Category("SmartPanelGrouper")> _
    Public Property ControlLeftOffset() As Integer Implements IControlOffset.ControlLeftOffset
        Get
            Return mvarControlLeftOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlLeftOffset = Value
            ArrangePanelGroups()
        End Set
    End Property

    <Category("SmartPanelGrouper")> _
    Public Property ControlRightOffset() As Integer Implements IControlOffset.ControlRightOffset
        Get
            Return mvarControlRightOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlRightOffset = Value
            ArrangePanelGroups()
        End Set
    End Property

    ''' <summary>
    ''' Places the viewers by their Lag along the grouper's direction, with splitter bars between.
    ''' </summary>
    Public Overridable Sub ArrangePanelGroups()
        If mvarInitialising OrElse mvarSmartPanelGroups Is Nothing Then Exit Sub
        Dim client As Rectangle = ClientRectangle
        Dim area As New Rectangle(client.X + mvarControlLeftOffset, client.Y + mvarControlTopOffset, _
            System.Math.Max(0, client.Width - mvarControlLeftOffset - mvarControlRightOffset), _
            System.Math.Max(0, client.Height - mvarControlTopOffset - mvarControlBottomOffset))
        ' A drawn border takes one pixel from every side: a 200 x 100 area at (0,0) becomes 198 x
        ' 98 at (1,1).
        If mvarDrawBorder Then area.Inflate(-1, -1)
        Dim count As Integer = mvarSmartPanelGroups.Count
        ' The bar list is brought to count - 1 before the empty check, so removing all viewers
        ' also removes and disposes every bar. New bars start vertical; the loop below sets their
        ' real direction.
        While mvarSplitters.Count < System.Math.Max(0, count - 1)
            Dim newBar As New SmartPanelSplitter(CubesPlayer.ResizeBar.Direction.Vertical, Me)
            newBar.BackColor = mvarSplitterBackColor
            mvarSplitters.Add(newBar)
            Controls.Add(newBar)
        End While
        While mvarSplitters.Count > System.Math.Max(0, count - 1)
            Dim oldBar As SmartPanelSplitter = mvarSplitters(mvarSplitters.Count - 1)
            mvarSplitters.RemoveAt(mvarSplitters.Count - 1)
            Controls.Remove(oldBar)
            oldBar.Dispose()
        End While
        If count = 0 Then Exit Sub
        Dim horizontal As Boolean = (mvarPanelDirection = PanelDirectionEnum.LeftToRight)
        ' Length left for the viewers once the bars are taken out: width 400, three viewers and
        ' bars of 4 leave 392.
        Dim total As Integer = If(horizontal, area.Width, area.Height) - (count - 1) * mvarSplitterbarSize
        ' Each viewer's Lag selects its share. Lags 50, 0, 0 on 392 give 196, then 98 and 98 for
        ' the two viewers with no fixed share.
        Dim lengths() As Integer = SmartPanelViewer.ShareOut(total, mvarSmartPanelGroups.Cast(Of SmartPanelViewer).Select(Function(v) v.Lag).ToArray())
        Dim position As Integer = If(horizontal, area.X, area.Y)
        For index As Integer = 0 To count - 1
            Dim viewer As SmartPanelViewer = mvarSmartPanelGroups(index)
            ' A docked viewer would have its bounds set by the parent's layout, overriding the
            ' rectangle placed here.
            viewer.Dock = DockStyle.None
            If horizontal Then
                viewer.Bounds = New Rectangle(position, area.Y, lengths(index), area.Height)
            Else
                viewer.Bounds = New Rectangle(area.X, position, area.Width, lengths(index))
            End If
            position += lengths(index)
            If index < count - 1 Then
                Dim bar As SmartPanelSplitter = mvarSplitters(index)
                bar.Direction = If(horizontal, CubesPlayer.ResizeBar.Direction.Vertical, CubesPlayer.ResizeBar.Direction.Horizontal)
                ' The bar goes straight after the viewer, and position then skips the bar's size
                ' before the next viewer.
                bar.Bounds = If(horizontal, New Rectangle(position, area.Y, mvarSplitterbarSize, area.Height), New Rectangle(area.X, position, area.Width, mvarSplitterbarSize))
                position += mvarSplitterbarSize
            End If
        Next
        Invalidate()
    End Sub

    Public Sub ResizeBarMoved(ByVal MyBar As ResizeBar, ByVal MyDelta As Integer) Implements IResizeSource.ResizeBarMoved
        ' TryCast yields Nothing for a bar of another type, and IndexOf then gives -1. Such bars,
        ' and a bar with no viewer after it, are ignored.
        Dim index As Integer = mvarSplitters.IndexOf(TryCast(MyBar, SmartPanelSplitter))
        If index < 0 OrElse index + 1 >= mvarSmartPanelGroups.Count Then Exit Sub
        Dim horizontal As Boolean = (mvarPanelDirection = PanelDirectionEnum.LeftToRight)
        Dim before As SmartPanelViewer = mvarSmartPanelGroups(index)
        Dim after As SmartPanelViewer = mvarSmartPanelGroups(index + 1)
        Dim beforeLength As Integer = If(horizontal, before.Width, before.Height)
        Dim afterLength As Integer = If(horizontal, after.Width, after.Height)
        ' Clamps the delta so neither neighbour goes below zero length: with before at 150 and
        ' after at 200, a delta of 250 becomes 200 and -400 becomes -150.
        MyDelta = System.Math.Max(-beforeLength, System.Math.Min(afterLength, MyDelta))
        Dim total As Integer = If(horizontal, Width, Height)
        If total <= 0 Then Exit Sub
        ' The new shares are percentages of the grouper's whole Width or Height, rounded by CInt
        ' half to even. With width 400, before 150, after 200 and delta 30, the results are
        ' 180/400 = 45 and 170/400 = 42.5, which becomes 42. Max(1, ...) keeps each Lag at least
        ' 1, so ShareOut does not treat it as 0 and share it equally.
        before.Lag = System.Math.Max(1, CInt(100 * (beforeLength + MyDelta) / total))
        after.Lag = System.Math.Max(1, CInt(100 * (afterLength - MyDelta) / total))
        ' PanelPercent mirrors the new Lag, and setting it raises each viewer's LagChanged.
        before.PanelPercent = before.Lag
        after.PanelPercent = after.Lag
        ArrangePanelGroups()
    End Sub

    Private Sub OnGroupInserted(ByVal MyIndex As Integer, ByVal MyViewer As SmartPanelViewer) Handles mvarSmartPanelGroups.Inserted
        ' A new viewer becomes a child control before the layout places it.
        Controls.Add(MyViewer)
        ArrangePanelGroups()
    End Sub

    Private Sub OnGroupRemoved(ByVal MyIndex As Integer, ByVal MyViewer As SmartPanelViewer) Handles mvarSmartPanelGroups.Removed
        Controls.Remove(MyViewer)
        ArrangePanelGroups()
    End Sub

    ''' <summary>
    ''' Takes every viewer the collection yields at this point out of the child controls, without
    ''' disposing them; Cleared then arranges, which also drops every bar.
    ''' </summary>
    Private Sub OnGroupsClearing() Handles mvarSmartPanelGroups.Clearing
        For Each viewer As SmartPanelViewer In mvarSmartPanelGroups
            Controls.Remove(viewer)
        Next
    End Sub

    Private Sub OnGroupsCleared() Handles mvarSmartPanelGroups.Cleared
        ArrangePanelGroups()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ArrangePanelGroups()
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        mvarInitialising = True
    End Sub

    ''' <summary>
    ''' Clears the flag and runs the one layout that was skipped while initialising.
    ''' </summary>
    Public Sub EndInit() Implements ISupportInitialize.EndInit
        mvarInitialising = False
        ArrangePanelGroups()
    End Sub

    ''' <summary>
    ''' Let other types in the assembly raise this control's MouseDown and MouseMove events through
    ''' the standard On methods.
    ''' </summary>
    Friend Overridable Sub DoMouseDown(ByVal e As MouseEventArgs)
        OnMouseDown(e)
    End Sub

    Friend Overridable Sub DoMouseMove(ByVal e As MouseEventArgs)
        OnMouseMove(e)
    End Sub

    ''' <summary>
    ''' Protected Friend, so derived types and the assembly can both raise SelectionChanged.
    ''' </summary>
    Protected Friend Overridable Sub OnSelectionChanged(ByVal e As EventArgs)
        RaiseEvent SelectionChanged(Me, e)
    End Sub

End Class
End Namespace
