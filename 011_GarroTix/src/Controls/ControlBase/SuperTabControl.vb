' Holds the state shared by the tab control looks, with no layout or drawing of its own, since
' Recalculate is empty here. Setters that change geometry (image list, back colour, border,
' offsets) call Recalculate and then Invalidate, while colour-only setters just Invalidate; size
' and font changes do the same. Each collection event keeps its place before or after the list
' change when it is forwarded, which tells a derived look whether a page is already in the
' collection. FindFocus and RecursiveMonitor let a look remember the focused control of a page and
' repaint when the focus enters or leaves page content.
Imports System.ComponentModel
Namespace Controls.ControlBase
''' <summary>
''' Base of the tab controls: keeps the page collection, the selected index, the host panel the
''' page contents live in, and the colours and offsets the derived looks paint with. The page
''' hooks (OnPageInserted, SelectPage, AddTabPage...) are left to the derived control; this base
''' wires the collection events to them and routes the mouse to DoMouseDown/DoMouseMove.
''' </summary>
<Designer(GetType(SuperTabControlDesigner))> _
Public Class SuperTabControl
    Inherits UserControl
    Implements IControlOffset, IDrawBorder

    ''' <summary>
    ''' Both are raised only through OnSelectionChanging and OnSelectionChanged, which derived looks
    ''' call; this class never raises them by itself.
    ''' </summary>
    Public Event SelectionChanging As EventHandler
    Public Event SelectionChanged As EventHandler

    ''' <summary>
    ''' WithEvents lets the Handles clauses in the collection events region receive all six events
    ''' of whatever collection this field holds.
    ''' </summary>
    Protected WithEvents mvarSuperPages As SuperTabPageCollection
    Protected mvarHostPanel As Panel
    ''' <summary>
    ''' -1 means no page is selected; SelectedTabPage treats every value outside 0..Count-1 the same
    ''' way.
    ''' </summary>
    Protected mvarSelectedPageIndex As Integer = -1
    Protected mvarStartPageIndex As Integer = -1
    Protected mvarRecordFocus As Boolean = True

    Protected mvarImageList As ImageList
    ''' <summary>
    ''' This is the default tab image size until an ImageList is assigned, after which the ImageList
    ''' setter copies the list's ImageSize over these values.
    ''' </summary>
    Protected mvarImageWidth As Integer = 16
    Protected mvarImageHeight As Integer = 16
    Protected mvarImageGapTopExtra As Integer
    Protected mvarImageGapBottomExtra As Integer

    Protected mvarTextColor As Color = SystemColors.ControlText
    Protected mvarTextInactiveColor As Color = SystemColors.GrayText
    Protected mvarTabAreaColor As Color = SystemColors.Control
    Protected mvarDrawBorder As Boolean
    Protected mvarDrawBorderColor As Color = SystemColors.ControlDark
    Protected mvarHeaderStartColor As Color = SystemColors.ActiveCaption
    Protected mvarHeaderEndColor As Color = SystemColors.GradientActiveCaption
    Protected mvarHeaderForeColor As Color = SystemColors.ActiveCaptionText
    Protected mvarSuperHeaderType As SuperHeaderTypeEnum = SuperHeaderTypeEnum.SHT_None

    ''' <summary>
    ''' These offsets are kept here for IControlOffset, and each setter re-runs Recalculate; how
    ''' they shape the tab and page areas is up to the derived Recalculate.
    ''' </summary>
    Protected mvarControlTopOffset As Integer
    Protected mvarControlBottomOffset As Integer
    Protected mvarControlLeftOffset As Integer
    Protected mvarControlRightOffset As Integer

    Public Sub New()
        MyBase.New()
        ' Buffered user painting with no separate erase avoids flicker, and ResizeRedraw repaints
        ' the whole control on each size change.
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
        mvarSuperPages = New SuperTabPageCollection()
        mvarHostPanel = New Panel()
        ' Transparent lets the control's own painted background show through the panel; a Panel
        ' accepts a transparent BackColor, which it draws from its parent.
        mvarHostPanel.BackColor = Color.Transparent
        ' No bounds are set here, so the panel keeps its default size until a derived layout
        ' places it.
        Controls.Add(mvarHostPanel)
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Content serialization makes the designer save the pages themselves, since the property is
    ''' read-only.
    ''' </summary>
    <Category("SuperTabControl"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property SuperTabPages() As SuperTabPageCollection
        Get
            Return mvarSuperPages
        End Get
    End Property

    <Browsable(False)> _
    Public Overridable Property SelectedPageIndex() As Integer
        Get
            Return mvarSelectedPageIndex
        End Get
        Set(ByVal Value As Integer)
            ' The setter only stores the value, with no range check, no SelectionChanging or
            ' SelectionChanged and no page switch; any such effect belongs to a derived override.
            mvarSelectedPageIndex = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Overridable Property SelectedTabPage() As SuperTabPage
        Get
            ' Any index outside 0..Count-1, including the initial -1, gives Nothing instead of an
            ' exception.
            If mvarSelectedPageIndex < 0 OrElse mvarSelectedPageIndex >= mvarSuperPages.Count Then Return Nothing
            Return mvarSuperPages.Item(mvarSelectedPageIndex)
        End Get
        Set(ByVal Value As SuperTabPage)
            ' This goes through the overridable SelectedPageIndex, so a derived override runs; a
            ' page that is not in the collection, or Nothing, gives IndexOf -1, which means no
            ' selection.
            SelectedPageIndex = mvarSuperPages.IndexOf(Value)
        End Set
    End Property

    ''' <summary>
    ''' The panel the page contents are placed in; it covers the page area the layout computes.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property HostPanel() As Panel
        Get
            Return mvarHostPanel
        End Get
    End Property

    <Category("SuperTabControl")> _
    Public Property ImageList() As ImageList
        Get
            Return mvarImageList
        End Get
        Set(ByVal Value As ImageList)
            ' The reference comparison skips the relayout when the same list is assigned again.
            If Not mvarImageList Is Value Then
                mvarImageList = Value
                ' Assigning Nothing keeps the last image size in mvarImageWidth and
                ' mvarImageHeight.
                If Not Value Is Nothing Then
                    mvarImageWidth = Value.ImageSize.Width
                    mvarImageHeight = Value.ImageSize.Height
                End If
                ' The image size feeds tab geometry, so the layout runs before the repaint.
                Recalculate()
                Invalidate()
            End If
        End Set
    End Property

    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal Value As Color)
            ' Routed through the overridable DefineBackColor, which here only sets the base
            ' colour; a derived look can override it to recolour its own parts before Recalculate
            ' runs.
            DefineBackColor(Value)
            Recalculate()
            Invalidate()
        End Set
    End Property

    <Category("SuperTabControl")> _
    Public Property TextColor() As Color
        Get
            Return mvarTextColor
        End Get
        Set(ByVal Value As Color)
            mvarTextColor = Value
            ' Text colours affect only painting, so no relayout is done.
            Invalidate()
        End Set
    End Property

    <Category("SuperTabControl")> _
    Public Property TextInactiveColor() As Color
        Get
            Return mvarTextInactiveColor
        End Get
        Set(ByVal Value As Color)
            mvarTextInactiveColor = Value
            Invalidate()
        End Set
    End Property

    <Category("SuperTabControl")> _
    Public Property TabAreaColor() As Color
        Get
            Return mvarTabAreaColor
        End Get
        Set(ByVal Value As Color)
            mvarTabAreaColor = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Whether the focused child of a page is remembered when the page is left, so that it gets
    ''' the focus back when the page is selected again.
    ''' </summary>
    <Category("SuperTabControl"), DefaultValue(True)> _
    Public Property RecordFocus() As Boolean
        Get
            Return mvarRecordFocus
        End Get
        Set(ByVal Value As Boolean)
            mvarRecordFocus = Value
        End Set
    End Property

    <Category("SuperTabControl")> _
    Public Property DrawBorder() As Boolean Implements IDrawBorder.DrawBorder
        Get
            Return mvarDrawBorder
        End Get
        Set(ByVal Value As Boolean)
            mvarDrawBorder = Value
            ' The border changes the area the derived layout works in, so the layout runs before
            ' the repaint.
            Recalculate()
            Invalidate()
        End Set
    End Property

    <Category("SuperTabControl")> _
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

    <Category("SuperTabControl")> _
    Public Property ControlTopOffset() As Integer Implements IControlOffset.ControlTopOffset
        Get
            Return mvarControlTopOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlTopOffset = Value
            Recalculate()
            Invalidate()
        End Set
    End Property

    <Category("SuperTabControl")> _
    Public Property ControlBottomOffset() As Integer Implements IControlOffset.ControlBottomOffset
        Get
            Return mvarControlBottomOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlBottomOffset = Value
            Recalculate()
            Invalidate()
        End Set
    End Property

    <Category("SuperTabControl")> _
    Public Property ControlLeftOffset() As Integer Implements IControlOffset.ControlLeftOffset
        Get
            Return mvarControlLeftOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlLeftOffset = Value
            Recalculate()
            Invalidate()
        End Set
    End Property

    <Category("SuperTabControl")> _
    Public Property ControlRightOffset() As Integer Implements IControlOffset.ControlRightOffset
        Get
            Return mvarControlRightOffset
        End Get
        Set(ByVal Value As Integer)
            mvarControlRightOffset = Value
            Recalculate()
            Invalidate()
        End Set
    End Property

#End Region

#Region "Hooks for the derived looks"

    Protected Overridable Sub DefineBackColor(ByVal MyNewColor As Color)
        ' Base behaviour only sets the UserControl colour; the BackColor setter then runs
        ' Recalculate and Invalidate after it.
        MyBase.BackColor = MyNewColor
    End Sub

    ''' <summary>
    ''' Computes the tab and page rectangles; the derived look supplies the layout.
    ''' </summary>
    Protected Overridable Sub Recalculate()
    End Sub

    ''' <summary>
    ''' CollectionBase.Clear runs OnClear before emptying the list and raises no Removing or Removed
    ''' for each page, so a look must let go of all its pages in these two clear hooks.
    ''' </summary>
    Protected Overridable Sub OnPagesClearing()
    End Sub
    Protected Overridable Sub OnPagesCleared()
    End Sub
    ''' <summary>
    ''' The Inserting hook runs before the page is in the collection and the Inserted hook after, so
    ''' Count and IndexOf differ between the two calls.
    ''' </summary>
    Protected Overridable Sub OnPageInserting(ByVal MyIndex As Integer, ByVal MyPage As SuperTabPage)
    End Sub
    Protected Overridable Sub OnPageInserted(ByVal MyIndex As Integer, ByVal MyPage As SuperTabPage)
    End Sub
    ''' <summary>
    ''' The Removing hook runs while the page is still at MyIndex, and the Removed hook after it is
    ''' gone.
    ''' </summary>
    Protected Overridable Sub OnPageRemoving(ByVal MyIndex As Integer, ByVal MyPage As SuperTabPage)
    End Sub
    Protected Overridable Sub OnPageRemoved(ByVal MyIndex As Integer, ByVal MyPage As SuperTabPage)
    End Sub
    Protected Overridable Sub SelectPage(ByVal MyPage As SuperTabPage)
    End Sub
    Protected Overridable Sub DeselectPage(ByVal MyPage As SuperTabPage)
    End Sub
    Protected Overridable Sub AddTabPage(ByVal MyPage As SuperTabPage)
    End Sub
    Protected Overridable Sub RemoveTabPage(ByVal MyPage As SuperTabPage)
    End Sub
    Protected Overridable Sub ChangePage(ByVal MyPage As SuperTabPage)
    End Sub
    ''' <summary>
    ''' ChangePageVisible comes in two overloads, one taking the page and one its index, and both do
    ''' nothing here.
    ''' </summary>
    Protected Overridable Sub ChangePageVisible(ByVal MyPage As SuperTabPage)
    End Sub
    Protected Overridable Sub ChangePageVisible(ByVal MyIndex As Integer)
    End Sub
    Protected Overridable Sub HandleShowingTabPage(ByVal MyPage As SuperTabPage, ByVal MyControl As Control)
    End Sub
    Protected Overridable Sub OnPagePropertyChanged(ByVal MyPage As SuperTabPage, ByVal MyProperty As Integer, ByVal oldValue As Object)
    End Sub

    ''' <summary>
    ''' The mouse hooks are Friend Overridable, so the mouse overrides below and other types in the
    ''' assembly can call them.
    ''' </summary>
    Friend Overridable Sub DoMouseUp(ByVal e As MouseEventArgs)
    End Sub
    Friend Overridable Sub DoMouseDown(ByVal e As MouseEventArgs)
    End Sub
    Friend Overridable Sub DoMouseMove(ByVal e As MouseEventArgs)
    End Sub
    Friend Overridable Sub DoMouseLeave(ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' Protected Friend lets derived looks and same-assembly code raise SelectionChanging.
    ''' </summary>
    Protected Friend Overridable Sub OnSelectionChanging(ByVal e As EventArgs)
        RaiseEvent SelectionChanging(Me, e)
    End Sub

    Protected Friend Overridable Sub OnSelectionChanged(ByVal e As EventArgs)
        RaiseEvent SelectionChanged(Me, e)
    End Sub

#End Region

#Region "Collection events"

    ''' <summary>
    ''' Each private handler forwards with the same arguments, keeping the collection's order of
    ''' before and after calls.
    ''' </summary>
    Private Sub OnCollectionClearing() Handles mvarSuperPages.Clearing
        OnPagesClearing()
    End Sub
    Private Sub OnCollectionCleared() Handles mvarSuperPages.Cleared
        OnPagesCleared()
    End Sub
    Private Sub OnCollectionInserting(ByVal MyIndex As Integer, ByVal MyPage As SuperTabPage) Handles mvarSuperPages.Inserting
        OnPageInserting(MyIndex, MyPage)
    End Sub
    Private Sub OnCollectionInserted(ByVal MyIndex As Integer, ByVal MyPage As SuperTabPage) Handles mvarSuperPages.Inserted
        OnPageInserted(MyIndex, MyPage)
    End Sub
    Private Sub OnCollectionRemoving(ByVal MyIndex As Integer, ByVal MyPage As SuperTabPage) Handles mvarSuperPages.Removing
        OnPageRemoving(MyIndex, MyPage)
    End Sub
    Private Sub OnCollectionRemoved(ByVal MyIndex As Integer, ByVal MyPage As SuperTabPage) Handles mvarSuperPages.Removed
        OnPageRemoved(MyIndex, MyPage)
    End Sub

#End Region

#Region "Mouse, size and focus"

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        ' The base call comes first, so MouseDown subscribers run before the derived look handles
        ' the click.
        DoMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        DoMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        DoMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        DoMouseLeave(e)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' Tab and page rectangles depend on the size, so they are recomputed before the repaint.
        Recalculate()
        Invalidate()
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        ' Tab sizes can depend on text size, so the layout runs again.
        Recalculate()
        Invalidate()
    End Sub

    ''' <summary>
    ''' The innermost child of MyControl that holds the focus, or Nothing.
    ''' </summary>
    Protected Function FindFocus(ByVal MyControl As Control) As Control
        ' Example: the TextBox inside a page's GroupBox has the focus. The page is not Focused,
        ' but its GroupBox child ContainsFocus, so the search recurses into the GroupBox and
        ' returns the TextBox.
        If MyControl Is Nothing Then Return Nothing
        ' A control that holds the focus itself is returned before its children are searched.
        If MyControl.Focused Then Return MyControl
        For Each child As Control In MyControl.Controls
            ' Only the child that contains the focus is followed; when MyControl neither has nor
            ' contains the focus, the loop ends and Nothing is returned.
            If child.ContainsFocus Then Return FindFocus(child)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Hooks (or unhooks) the focus handlers on every child of MyControl, so that the control
    ''' repaints when the focus moves into or out of a page.
    ''' </summary>
    Protected Sub RecursiveMonitor(ByVal MyControl As Control, ByVal MyMonitor As Boolean)
        ' This walks the whole subtree depth-first and hooks every descendant but not MyControl
        ' itself; controls added to the tree afterwards are not hooked.
        For Each child As Control In MyControl.Controls
            If MyMonitor Then
                ' Calling with True twice on the same tree adds each handler twice, so each
                ' monitoring call needs a matching call with False.
                AddHandler child.GotFocus, AddressOf OnPageEnter
                AddHandler child.LostFocus, AddressOf OnPageLeave
            Else
                ' AddressOf on the same method of this instance matches the delegate added above,
                ' so each call removes one earlier subscription.
                RemoveHandler child.GotFocus, AddressOf OnPageEnter
                RemoveHandler child.LostFocus, AddressOf OnPageLeave
            End If
            RecursiveMonitor(child, MyMonitor)
        Next
    End Sub

    Protected Overridable Sub OnPageEnter(ByVal sender As Object, ByVal e As EventArgs)
        ' The whole control repaints whenever a monitored child gains or loses the focus.
        Invalidate()
    End Sub
    Protected Overridable Sub OnPageLeave(ByVal sender As Object, ByVal e As EventArgs)
        Invalidate()
    End Sub
    Protected Overridable Sub OnPageMouseEnter(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
    Protected Overridable Sub OnPageMouseLeave(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
    Protected Overridable Sub OnPageMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    End Sub

#End Region

End Class
End Namespace
