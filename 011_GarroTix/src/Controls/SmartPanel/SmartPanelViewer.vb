' Lays out SmartPanels in a row, in a column or on top of one another, with draggable splitter
' bars between neighbours and an optional parameter strip above them. The SmartPanels collection's
' events add panels to or take them from the child controls, then rerun ArrangePanels.
' ArrangePanels also runs on resize, on EndInit and after each layout property change. It takes
' the free area from PanelArea, brings the bars in step through SyncSplitters and sizes the panels
' with ShareOut. ResizeBarMoved turns a drag into new Lag values for two panels and arranges
' again, so each panel's Lag carries its size between layouts.
Imports System.ComponentModel
Imports CubesPlayer.ResizeBar
Imports GarroTix.Controls.ControlBase
Namespace Controls.SmartPanel
''' <summary>
''' Shows its SmartPanels in a row (Horizontal) or a column (Vertical), with a splitter bar
''' between two panels. ArrangePanels shares the length out: a panel with a Lag of 1 to 100 gets
''' that percentage, the others share the rest equally. Dragging a splitter moves the space
''' between its two neighbours. An optional parameter strip (Parameters) is shown on top.
''' </summary>
<Designer(GetType(SmartPanelDesigner))> _
Public Class SmartPanelViewer
    Inherits UserControl
    Implements IControlOffset, IDrawBorder, ISupportInitialize, IResizeSource

    ''' <summary>
    ''' None, Horizontal and Vertical are the only distinct values, and the other names alias them.
    ''' None lays every panel over the whole area. Any value other than None or Horizontal stacks
    ''' the panels top to bottom.
    ''' </summary>
    Public Enum PanelDirectionEnum
        None
        Horizontal
        Vertical
        HorizontalSplitter = Horizontal
        ncHorizontal = Horizontal
        HStack = Horizontal
        Right = Horizontal
        Clockwise = Horizontal
        VerticalSplitter = Vertical
        ncVertical = Vertical
        Bottom = Vertical
        Clockwise90 = Vertical
    End Enum

    Public Event SelectionChanged As EventHandler
    ''' <summary>
    ''' Raised with the new PanelPercent whenever it is set, e.g. after a splitter drag.
    ''' </summary>
    Public Event LagChanged As LagChangedHandler

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive the collection's change events. It
    ''' is created in the constructor with this viewer as its owner.
    ''' </summary>
    Protected WithEvents mvarSmartPanels As SmartPanels
    Protected mvarPanelDirection As PanelDirectionEnum = PanelDirectionEnum.Horizontal
    Protected mvarSplitterBackColor As Color = SystemColors.Control
    Protected mvarSplitterbarSize As Integer = 4
    ''' <summary>
    ''' Percentage reported through LagChanged. SmartPanelGrouper sets it after a drag, but the
    ''' grouper's layout reads mvarLag instead.
    ''' </summary>
    Protected mvarPanelPercent As Decimal
    Protected mvarLag As Integer
    Protected mvarDrawBorder As Boolean
    Protected mvarDrawBorderColor As Color = SystemColors.ControlDark
    Protected mvarControlTopOffset As Integer
    Protected mvarControlBottomOffset As Integer
    Protected mvarControlLeftOffset As Integer
    Protected mvarControlRightOffset As Integer
    ''' <summary>
    ''' Exists only while Parameters is not Nothing. The Parameters setter creates, adds, removes
    ''' and disposes it, and PanelArea places it.
    ''' </summary>
    Protected mvarParamDisplay As ParamDisplay
    ''' <summary>
    ''' Upper limit for the strip's width; the strip is narrower when the area is.
    ''' </summary>
    Protected mvarParamDisplayWidth As Integer = 300
    ''' <summary>
    ''' True between BeginInit and EndInit. While it is set, ArrangePanels returns at once, so there
    ''' is just one layout at EndInit.
    ''' </summary>
    Protected mvarInitialising As Boolean
    ''' <summary>
    ''' Bar i sits between panel i and panel i + 1. Only SyncSplitters creates and disposes bars;
    ''' ArrangePanels places them.
    ''' </summary>
    Private ReadOnly mvarSplitters As New List(Of SmartPanelSplitter)

    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
        mvarSmartPanels = New SmartPanels(Me)
    End Sub

#Region "Properties"

    <Category("SmartPanelViewer"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property SmartPanels() As SmartPanels
        Get
            Return mvarSmartPanels
        End Get
    End Property

    <Category("SmartPanelViewer")> _
    Public Property PanelDirection() As PanelDirectionEnum
        Get
            Return mvarPanelDirection
        End Get
        Set(ByVal Value As PanelDirectionEnum)
            mvarPanelDirection = Value
            ArrangePanels()
        End Set
    End Property

    <Category("SmartPanelViewer")> _
    Public Property SplitterBackColor() As Color
        Get
            Return mvarSplitterBackColor
        End Get
        Set(ByVal Value As Color)
            ' Recolours the existing bars; bars created later take the colour from the field.
            mvarSplitterBackColor = Value
            For Each bar As SmartPanelSplitter In mvarSplitters
                bar.BackColor = Value
            Next
        End Set
    End Property

    <Category("SmartPanelViewer")> _
    Public Property SplitterbarSize() As Integer
        Get
            Return mvarSplitterbarSize
        End Get
        Set(ByVal Value As Integer)
            ' Clamped to at least one pixel.
            mvarSplitterbarSize = System.Math.Max(1, Value)
            ArrangePanels()
        End Set
    End Property

    <Category("SmartPanelViewer")> _
    Public Property PanelPercent() As Decimal
        Get
            Return mvarPanelPercent
        End Get
        Set(ByVal Value As Decimal)
            ' Raises LagChanged on every set, even when the value is the same, and does not start
            ' a layout.
            mvarPanelPercent = Value
            RaiseEvent LagChanged(mvarPanelPercent)
        End Set
    End Property

    ''' <summary>
    ''' The share (1 to 100 percent) this viewer takes in its SmartPanelGrouper; 0 shares equally.
    ''' </summary>
    <Category("SmartPanelViewer")> _
    Public Property Lag() As Integer
        Get
            Return mvarLag
        End Get
        Set(ByVal Value As Integer)
            ' Storing Lag alone re-arranges nothing; SmartPanelGrouper's next ArrangePanelGroups
            ' reads it.
            mvarLag = Value
        End Set
    End Property

    <Category("SmartPanelViewer")> _
    Public Property ParamDisplayWidth() As Integer
        Get
            Return mvarParamDisplayWidth
        End Get
        Set(ByVal Value As Integer)
            mvarParamDisplayWidth = Value
            ArrangePanels()
        End Set
    End Property

    ''' <summary>
    ''' Name / value pairs shown in a strip above the panels; Nothing hides the strip.
    ''' </summary>
    <Category("SmartPanelViewer"), DefaultValue(GetType(String(,)), Nothing)> _
    Public Property Parameters() As String(,)
        Get
            If mvarParamDisplay Is Nothing Then Return Nothing
            Return mvarParamDisplay.Parameters
        End Get
        Set(ByVal Value As String(,))
            ' Nothing removes and disposes the strip, so the panels get its rows back in the
            ' layout below.
            If Value Is Nothing Then
                If Not mvarParamDisplay Is Nothing Then
                    Controls.Remove(mvarParamDisplay)
                    mvarParamDisplay.Dispose()
                    mvarParamDisplay = Nothing
                End If
            Else
                ' The strip is created once and reused; later sets only replace its Parameters.
                If mvarParamDisplay Is Nothing Then
                    mvarParamDisplay = New ParamDisplay()
                    Controls.Add(mvarParamDisplay)
                End If
                mvarParamDisplay.Parameters = Value
            End If
            ArrangePanels()
        End Set
    End Property

    <Category("SmartPanelViewer")> _
    Public Property DrawBorder() As Boolean Implements IDrawBorder.DrawBorder
        Get
            Return mvarDrawBorder
        End Get
        Set(ByVal Value As Boolean)
            mvarDrawBorder = Value
            ArrangePanels()
        End Set
    End Property

    <Category("SmartPanelViewer")> _
    Public Property DrawBorderColor() As Color Implements IDrawBorder.DrawBorderColor
        Get
            Return mvarDrawBorderColor
        End Get
        Set(ByVal Value As Color)
            mvarDrawBorderColor = Value
            Invalidate()
        End Set
    End Property

    <Category("SmartPanelViewer")> _
    Public Property ControlTopOffset() As Integer Implements IControlOffset.ControlTopOffset
        Get
            Return mvarControlTopOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlTopOffset = Value
            ArrangePanels()
        End Set
    End Property

    <Category("SmartPanelViewer")> _
    Public Property ControlBottomOffset() As Integer Implements IControlOffset.ControlBottomOffset
        Get
            Return mvarControlBottomOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlBottomOffset = Value
            ArrangePanels()
        End Set
    End Property

    <Category("SmartPanelViewer")> _
    Public Property ControlLeftOffset() As Integer Implements IControlOffset.ControlLeftOffset
        Get
            Return mvarControlLeftOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlLeftOffset = Value
            ArrangePanels()
        End Set
    End Property

    <Category("SmartPanelViewer")> _
    Public Property ControlRightOffset() As Integer Implements IControlOffset.ControlRightOffset
        Get
            Return mvarControlRightOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlRightOffset = Value
            ArrangePanels()
        End Set
    End Property

#End Region

#Region "Layout"

    ''' <summary>
    ''' The area the panels share: the client area less offsets, border and parameter strip.
    ''' </summary>
    Protected Function PanelArea() As Rectangle
        Dim client As Rectangle = ClientRectangle
        Dim area As New Rectangle(client.X + mvarControlLeftOffset, client.Y + mvarControlTopOffset, _
            System.Math.Max(0, client.Width - mvarControlLeftOffset - mvarControlRightOffset), _
            System.Math.Max(0, client.Height - mvarControlTopOffset - mvarControlBottomOffset))
        ' A drawn border takes one pixel from every side, and OnPaint draws the outline on that
        ' ring.
        If mvarDrawBorder Then area.Inflate(-1, -1)
        If Not mvarParamDisplay Is Nothing Then
            ' Strip height is 24 pixels per two rows, with an odd row rounded up, at least 24 and
            ' at most the area height. Five rows give 24 * 3 = 72, and zero rows still give 24.
            Dim stripHeight As Integer = System.Math.Min(area.Height, System.Math.Max(24, 24 * ((mvarParamDisplay.Parameters.GetLength(0) + 1) \ 2)))
            ' PanelArea places the strip itself, so every call repositions it as a side effect.
            mvarParamDisplay.Bounds = New Rectangle(area.X, area.Y, System.Math.Min(area.Width, mvarParamDisplayWidth), stripHeight)
            ' The panels get what lies below the strip. Its height cannot go negative because
            ' stripHeight never exceeds area.Height.
            area = New Rectangle(area.X, area.Y + stripHeight, area.Width, area.Height - stripHeight)
        End If
        Return area
    End Function

    ''' <summary>
    ''' Shares the length of the panel area out among the panels by their Lag and places the
    ''' splitter bars between them. With PanelDirection None every panel fills the whole area.
    ''' </summary>
    Public Overridable Sub ArrangePanels()
        If mvarInitialising OrElse mvarSmartPanels Is Nothing Then Exit Sub
        Dim area As Rectangle = PanelArea()
        Dim count As Integer = mvarSmartPanels.Count
        ' Bars are synced before the empty check, so emptying the viewer drops every bar.
        SyncSplitters(count)
        If count = 0 Then Exit Sub
        ' In this mode the bars are left at whatever bounds they had.
        If mvarPanelDirection = PanelDirectionEnum.None Then
            For Each panel As SmartPanel In mvarSmartPanels
                panel.Bounds = area
            Next
            Exit Sub
        End If
        Dim horizontal As Boolean = (mvarPanelDirection = PanelDirectionEnum.Horizontal)
        ' Length left once the bars are taken out: a 304-wide area with three panels and bars of 4
        ' leaves 296. A negative result is turned into 0 by ShareOut.
        Dim total As Integer = If(horizontal, area.Width, area.Height) - (count - 1) * mvarSplitterbarSize
        ' Lags 25, 0, 0 on 296 give 74 for the first panel and 111 each for the other two.
        Dim lengths() As Integer = ShareOut(total, mvarSmartPanels.Cast(Of SmartPanel).Select(Function(p) p.Lag).ToArray())
        Dim position As Integer = If(horizontal, area.X, area.Y)
        For index As Integer = 0 To count - 1
            Dim panel As SmartPanel = mvarSmartPanels(index)
            If horizontal Then
                panel.Bounds = New Rectangle(position, area.Y, lengths(index), area.Height)
            Else
                panel.Bounds = New Rectangle(area.X, position, area.Width, lengths(index))
            End If
            position += lengths(index)
            If index < count - 1 Then
                Dim bar As SmartPanelSplitter = mvarSplitters(index)
                ' A vertical bar separates panels placed side by side; a horizontal bar separates
                ' stacked panels.
                bar.Direction = If(horizontal, CubesPlayer.ResizeBar.Direction.Vertical, CubesPlayer.ResizeBar.Direction.Horizontal)
                bar.Bounds = If(horizontal, New Rectangle(position, area.Y, mvarSplitterbarSize, area.Height), New Rectangle(area.X, position, area.Width, mvarSplitterbarSize))
                position += mvarSplitterbarSize
            End If
        Next
        Invalidate()
    End Sub

    ''' <summary>
    ''' Splits MyTotal pixels: each Lag from 1 to 100 takes that percentage, the rest is shared
    ''' equally by the others; the last length takes what rounding leaves.
    ''' </summary>
    Public Shared Function ShareOut(ByVal MyTotal As Integer, ByVal MyLags() As Integer) As Integer()
        Dim count As Integer = MyLags.Length
        ' The array has count elements, so a count of 0 gives an empty array, which is returned at
        ' once.
        Dim lengths(count - 1) As Integer
        If count = 0 Then Return lengths
        ' A negative total, which occurs when the bars need more room than the area has, is shared
        ' out as 0.
        MyTotal = System.Math.Max(0, MyTotal)
        Dim fixedTotal As Integer = 0
        Dim freeCount As Integer = 0
        For index As Integer = 0 To count - 1
            ' Lags outside 1 to 100, such as 0 or 150, count as free and share what is left.
            If MyLags(index) > 0 AndAlso MyLags(index) <= 100 Then
                ' CInt rounds half to even: 101 * 30 / 100 = 30.3 gives 30.
                lengths(index) = CInt(MyTotal * MyLags(index) / 100)
                fixedTotal += lengths(index)
            Else
                freeCount += 1
            End If
        Next
        Dim rest As Integer = System.Math.Max(0, MyTotal - fixedTotal)
        For index As Integer = 0 To count - 1
            ' Only reached for a free entry, so freeCount is at least 1 and the division is never
            ' by zero. Integer division can leave a remainder, which goes to the last element.
            If Not (MyLags(index) > 0 AndAlso MyLags(index) <= 100) Then lengths(index) = rest \ freeCount
        Next
        ' The last length absorbs rounding and overshoot. Lags 30, 30, 30 on 101 give 30 each, and
        ' the last becomes 41. Lags 80, 80 on 100 give 80 each, and the last drops to 20.
        lengths(count - 1) += MyTotal - lengths.Sum()
        ' If the fixed shares overshoot by more than the last length, the last length is floored
        ' at zero. Lags 100, 100, 100 on 100 give -100 for the last, which becomes 0, while the
        ' earlier lengths stay as computed.
        If lengths(count - 1) < 0 Then lengths(count - 1) = 0
        Return lengths
    End Function

    Private Sub SyncSplitters(ByVal MyPanelCount As Integer)
        ' New bars start vertical and take the current splitter colour; ArrangePanels then sets
        ' their direction and bounds.
        While mvarSplitters.Count < System.Math.Max(0, MyPanelCount - 1)
            Dim bar As New SmartPanelSplitter(CubesPlayer.ResizeBar.Direction.Vertical, Me)
            bar.BackColor = mvarSplitterBackColor
            mvarSplitters.Add(bar)
            Controls.Add(bar)
        End While
        ' Surplus bars are taken from the end of the list, removed from the child controls and
        ' disposed.
        While mvarSplitters.Count > System.Math.Max(0, MyPanelCount - 1)
            Dim bar As SmartPanelSplitter = mvarSplitters(mvarSplitters.Count - 1)
            mvarSplitters.RemoveAt(mvarSplitters.Count - 1)
            Controls.Remove(bar)
            bar.Dispose()
        End While
    End Sub

    ''' <summary>
    ''' A splitter was dragged by MyDelta pixels: the panel before it grows and the one after it
    ''' shrinks by the same amount, and both keep their new share as Lag.
    ''' </summary>
    Public Sub ResizeBarMoved(ByVal MyBar As ResizeBar, ByVal MyDelta As Integer) Implements IResizeSource.ResizeBarMoved
        ' TryCast yields Nothing for a bar of another type, and IndexOf then gives -1. Such bars,
        ' and a bar with no panel after it, are ignored.
        Dim index As Integer = mvarSplitters.IndexOf(TryCast(MyBar, SmartPanelSplitter))
        If index < 0 OrElse index + 1 >= mvarSmartPanels.Count Then Exit Sub
        Dim horizontal As Boolean = (mvarPanelDirection = PanelDirectionEnum.Horizontal)
        Dim before As SmartPanel = mvarSmartPanels(index)
        Dim after As SmartPanel = mvarSmartPanels(index + 1)
        Dim beforeLength As Integer = If(horizontal, before.Width, before.Height)
        Dim afterLength As Integer = If(horizontal, after.Width, after.Height)
        ' Clamps the delta so neither neighbour goes below zero length: with before at 120 and
        ' after at 80, a delta of 100 becomes 80.
        MyDelta = System.Math.Max(-beforeLength, System.Math.Min(afterLength, MyDelta))
        ' The same length that ArrangePanels shares out, so the new Lags map back to pixels
        ' through ShareOut. A 404-wide area with two panels and bars of 4 gives 400.
        Dim total As Integer = If(horizontal, PanelArea.Width, PanelArea.Height) - (mvarSmartPanels.Count - 1) * mvarSplitterbarSize
        If total <= 0 Then Exit Sub
        ' With 200 and 200 and a delta of 50, the results are 250/400 = 62.5, which rounds to 62,
        ' and 150/400 = 37.5, which rounds to 38. Max(1, ...) keeps a squeezed panel on a fixed
        ' share, because a Lag of 0 would make ShareOut treat it as free.
        before.Lag = System.Math.Max(1, CInt(100 * (beforeLength + MyDelta) / total))
        after.Lag = System.Math.Max(1, CInt(100 * (afterLength - MyDelta) / total))
        ' PanelPercent mirrors the new Lag on each panel.
        before.PanelPercent = before.Lag
        after.PanelPercent = after.Lag
        ArrangePanels()
    End Sub

    Private Sub OnPanelsChanged(ByVal MyIndex As Integer, ByVal MyPanel As SmartPanel) Handles mvarSmartPanels.Inserted
        ' The panel gets its reference back to this viewer before it becomes a child control and
        ' is placed.
        MyPanel.SmartPanelViewer = Me
        Controls.Add(MyPanel)
        ArrangePanels()
    End Sub

    Private Sub OnPanelRemoved(ByVal MyIndex As Integer, ByVal MyPanel As SmartPanel) Handles mvarSmartPanels.Removed
        ' The removed panel leaves the child controls but is not disposed here.
        Controls.Remove(MyPanel)
        ArrangePanels()
    End Sub

    Private Sub OnPanelsClearing() Handles mvarSmartPanels.Clearing
        ' Takes every panel the collection yields at this point out of the child controls; Cleared
        ' then arranges, which also drops every bar.
        For Each panel As SmartPanel In mvarSmartPanels
            Controls.Remove(panel)
        Next
    End Sub

    Private Sub OnPanelsCleared() Handles mvarSmartPanels.Cleared
        ArrangePanels()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ArrangePanels()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If mvarDrawBorder Then
            Using borderPen As New Pen(mvarDrawBorderColor)
                ' The outline lies inside the offsets. The -1 keeps its right and bottom edges
                ' within the control, on the one-pixel ring that PanelArea leaves free.
                e.Graphics.DrawRectangle(borderPen, mvarControlLeftOffset, mvarControlTopOffset, _
                    Width - mvarControlLeftOffset - mvarControlRightOffset - 1, Height - mvarControlTopOffset - mvarControlBottomOffset - 1)
            End Using
        End If
    End Sub

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        mvarInitialising = True
    End Sub

    ''' <summary>
    ''' Clears the flag and runs the one layout that was skipped while initialising.
    ''' </summary>
    Public Sub EndInit() Implements ISupportInitialize.EndInit
        mvarInitialising = False
        ArrangePanels()
    End Sub

    ''' <summary>
    ''' Let other types in the assembly raise this viewer's MouseDown and MouseMove events through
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

#End Region

End Class
End Namespace
