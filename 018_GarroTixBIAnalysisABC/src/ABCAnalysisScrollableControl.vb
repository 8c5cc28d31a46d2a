''' <summary>
''' The scrolling base of ABCAnalysisControl and ABCAnalysisContainer. Content of CustomScrollArea size is
''' scrolled by its own scroll bars; CustomScrollPosition is the content's offset, zero or
''' negative like AutoScrollPosition, and the painting code shifts by it.
''' </summary>
Public Class ABCAnalysisScrollableControl
    Inherits UserControl

    Public Event HorizontalScrollPositionChanged As ScrollPositionChangedEventHandler
    Public Event VerticalScrollPositionChanged As ScrollPositionChangedEventHandler

    Protected mvarHScroll As HScrollBar
    Protected mvarVScroll As VScrollBar
    Private mvarCustomScrollArea As Size
    Private mvarUpdatingScrollBars As Boolean

    Public Sub New()
        MyBase.New()
        mvarHScroll = New HScrollBar With {.Dock = DockStyle.Bottom, .Visible = False, .Minimum = 0, .Maximum = 0}
        mvarVScroll = New VScrollBar With {.Dock = DockStyle.Right, .Visible = False, .Minimum = 0, .Maximum = 0}
        AddHandler mvarHScroll.ValueChanged, AddressOf OnHScrollValueChanged
        AddHandler mvarVScroll.ValueChanged, AddressOf OnVScrollValueChanged
        Me.Controls.Add(mvarHScroll)
        Me.Controls.Add(mvarVScroll)
    End Sub

    ''' <summary>
    ''' The size of the content. A smaller view shows the scroll bars; the position is kept within
    ''' the new range.
    ''' </summary>
    Public Property CustomScrollArea() As Size
        Get
            Return mvarCustomScrollArea
        End Get
        Set(ByVal value As Size)
            mvarCustomScrollArea = value
            Me.UpdateScrollBars()
        End Set
    End Property

    ''' <summary>
    ''' The content offset: (0, 0) unscrolled, (-x, -y) when scrolled x right and y down.
    ''' </summary>
    Public Property CustomScrollPosition() As Point
        Get
            Return New Point(-mvarHScroll.Value, -mvarVScroll.Value)
        End Get
        Set(ByVal value As Point)
            Me.UpdateScrollBars()
            mvarHScroll.Value = System.Math.Max(0, System.Math.Min(-value.X, Me.MaximumHScroll))
            mvarVScroll.Value = System.Math.Max(0, System.Math.Min(-value.Y, Me.MaximumVScroll))
        End Set
    End Property

    Public ReadOnly Property MaximumHScroll() As Integer
        Get
            Return System.Math.Max(0, mvarCustomScrollArea.Width - Me.ViewSize.Width)
        End Get
    End Property

    Public ReadOnly Property MaximumVScroll() As Integer
        Get
            Return System.Math.Max(0, mvarCustomScrollArea.Height - Me.ViewSize.Height)
        End Get
    End Property

    ''' <summary>
    ''' The room left to the content: the client area less the visible controls docked to its
    ''' edges (the scroll bars, a tool strip).
    ''' </summary>
    Protected ReadOnly Property ViewSize() As Size
        Get
            Dim myWidth As Integer = Me.ClientSize.Width
            Dim myHeight As Integer = Me.ClientSize.Height
            For Each myControl As Control In Me.Controls
                If Not myControl.Visible Then Continue For
                Select Case myControl.Dock
                    Case DockStyle.Top, DockStyle.Bottom
                        myHeight -= myControl.Height
                    Case DockStyle.Left, DockStyle.Right
                        myWidth -= myControl.Width
                End Select
            Next
            Return New Size(System.Math.Max(0, myWidth), System.Math.Max(0, myHeight))
        End Get
    End Property

    Protected Sub UpdateScrollBars()
        If mvarUpdatingScrollBars Then Exit Sub
        mvarUpdatingScrollBars = True
        Try
            ' Showing one bar narrows the view, which may call for the other one as well.
            For myPass As Integer = 1 To 2
                mvarVScroll.Visible = mvarCustomScrollArea.Height > Me.ViewSize.Height
                mvarHScroll.Visible = mvarCustomScrollArea.Width > Me.ViewSize.Width
            Next
            Dim myView As Size = Me.ViewSize
            Me.SetScrollRange(mvarHScroll, Me.MaximumHScroll, myView.Width)
            Me.SetScrollRange(mvarVScroll, Me.MaximumVScroll, myView.Height)
        Finally
            mvarUpdatingScrollBars = False
        End Try
    End Sub

    ''' <summary>
    ''' A scroll bar reaches Maximum - LargeChange + 1, so Maximum is the top value plus one page.
    ''' </summary>
    Private Sub SetScrollRange(ByVal MyScrollBar As ScrollBar, ByVal MyTopValue As Integer, ByVal MyPage As Integer)
        Dim myLargeChange As Integer = System.Math.Max(1, MyPage)
        If MyScrollBar.Value > MyTopValue Then MyScrollBar.Value = MyTopValue
        MyScrollBar.LargeChange = myLargeChange
        MyScrollBar.SmallChange = System.Math.Max(1, myLargeChange \ 10)
        MyScrollBar.Maximum = MyTopValue + myLargeChange - 1
    End Sub

    ''' <summary>
    ''' Keeps the scroll bars last in the control list, so docking gives them the edges first.
    ''' </summary>
    Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
        MyBase.OnControlAdded(e)
        If e.Control Is mvarHScroll OrElse e.Control Is mvarVScroll Then Exit Sub
        If mvarHScroll Is Nothing OrElse mvarVScroll Is Nothing Then Exit Sub
        Me.Controls.SetChildIndex(mvarHScroll, Me.Controls.Count - 1)
        Me.Controls.SetChildIndex(mvarVScroll, Me.Controls.Count - 1)
    End Sub

    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
        MyBase.OnLayout(e)
        Me.UpdateScrollBars()
    End Sub

    Private Sub OnHScrollValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Static myOldValue As Integer
        RaiseEvent HorizontalScrollPositionChanged(Me, New ScrollPositionChangedEventArgs(mvarHScroll.Value, myOldValue))
        myOldValue = mvarHScroll.Value
        Me.Invalidate(True)
    End Sub

    Private Sub OnVScrollValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Static myOldValue As Integer
        RaiseEvent VerticalScrollPositionChanged(Me, New ScrollPositionChangedEventArgs(mvarVScroll.Value, myOldValue))
        myOldValue = mvarVScroll.Value
        Me.Invalidate(True)
    End Sub
End Class
