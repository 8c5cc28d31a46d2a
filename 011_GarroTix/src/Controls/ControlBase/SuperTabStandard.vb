Option Strict On
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports CubesPlayer.ResizeBar
Namespace Controls.ControlBase
Partial Public Class SuperTabStandard
    Inherits SuperTabControl

    ''' <summary>
    ''' Default start and end insets of the tabs area, copied into the inset fields by the
    ''' constructor.
    ''' </summary>
    Protected Const START_OFFSET As Integer = 3
    Protected Const END_OFFSET As Integer = 3

    Public Enum TabLookEnum
        tbaStandard = 0                             ' Traditional look
        tbaDocument = 1                             ' Shows tab images, not bordered
        tbaBox = 2                                  ' Shows tab box open, always
        tbaOutlookBar = 3                           ' Docking windows look like outlook
        tbaToolbar = 4                              ' The tabs appear as clickable regions
        tbaNavigator = 5                            ' Navigator look
        ' The other names the forms' designers use: the standard look.
        Classic = tbaStandard
        Cube = tbaStandard
        Flat = tbaStandard
        MoveHeaderArrows = tbaStandard
        None = tbaStandard
        Normal = tbaStandard
        Office2003 = tbaStandard
        Office2007 = tbaStandard
        OfficeXP = tbaStandard
        OneNote = tbaStandard
        Planner = tbaStandard
        SMONotebook = tbaStandard
        SMONotebook2 = tbaStandard
        Standard = tbaStandard
        Style1 = tbaStandard
        Tab = tbaStandard
        Tabbed = tbaStandard
        Tree = tbaStandard
        VStudio2005 = tbaStandard
        Windows2003 = tbaStandard
        WindowsStyle = tbaStandard
        XP_2003 = tbaStandard
    End Enum

    Protected mvarTabsAreaStartInset As Integer                      ' Inset area between client rect and tab
    Protected mvarTabsAreaEndInset As Integer                        ' Inset area between client rect and tab
    Protected mvarTabLook As TabLookEnum                             ' Different look for tab controls
    Protected mvarTextAlignment As StringAlignment                   ' The text alignment to use
    '' These Structures are needed for the TabScroller (navigator style)            
    Protected Shared mvarPosition() As Integer
    ''' <summary>
    ''' An empty rectangle given to tabs before the scroll start. Rectangle is a value type, so each
    ''' page gets its own copy.
    ''' </summary>
    Protected Shared ReadOnly mvarNullPosition As New Rectangle
    Protected MeterY As Integer
    Protected MouseDownNow As Boolean
    Protected ThumbMoving As Boolean
    Protected CurrentMouseMove As Integer = 0
    ''' <summary>
    ''' Declares the Windows Sleep function, which blocks the calling thread.
    ''' </summary>
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

    Protected mvarPageHeight As Integer = 0            ' Height of tab pages
    Protected mvarHidetabs As Boolean                  ' To Hide Tabs or not to hide ?
    Protected mvarPositionTop As Boolean               ' Flag to indicate that the tabs are placed at top rather than bottom
    Protected mvarPageChanged As Boolean               ' Flag to imdicate that current tabpage was changed
    Protected mvarShrinkPagesToFit As Boolean          ' Allow smaller pages to squeeze
    Protected mvarBoldSelected As Boolean              ' Flag to make selected tab word bold
    Protected mvarDrawSeperator As Boolean             ' Shall we draw that seperator on the right of tabs ?

    ' Here are some important RECTANGLES of our TABCONTROL
    '~~> First define the whole panel rect
    Protected mvarPanelRect As Rectangle
    '~~> Then the Full ""Panel Area Rect""
    Protected mvarPanelAreaRect As Rectangle
    '~~> The area occupied by the tabs
    Protected mvarPanelTabsRect As Rectangle
    '~~> The heading if available which is not a part of the panel rect
    Protected mvarPanelHeadRect As Rectangle
    '~~> The thumb, placed between the head and pages, purely inside the panel area
    Protected mvarPanelThumbRect As Rectangle
    '~~> The visible page rectangle inside the panel area
    Protected mvarPanelPageVisibleRect As Rectangle

    ' And the colors created on the fly
    Protected mvarBackLight As Color
    Protected mvarBackLightLight As Color
    Protected mvarBackDark As Color
    Protected mvarBackDarkDark As Color
    Protected mvarTabBoxLineColor As Color
    Protected mvarTabBoxInnerColor As Color

    'these button win32 rects are required for the TABSCROLLER (navigator style)
    Protected mvarHeadRect As DrawHelperRect
    Protected mvarThumbRect As DrawHelperRect
    Protected mvarShaftAboveRect As DrawHelperRect
    Protected mvarShaftBelowRect As DrawHelperRect
    Protected mvarTailRect As DrawHelperRect
    Protected mvarSuperHeader As SuperHeader               ' Whether a headers needs to be added ?

    ' The following declarations are for the resizing of the thumb
    ' Whether a resize operation is in progress
    Protected mvarResizing As Boolean
    ' Temp vars used to calc deltas
    Protected mvarPointStart As Point
    Protected mvarPointCurrent As Point
    Protected mvarPointTemp As Point
    Protected mvarPointEnd As Point


    ' Constructor
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Default Drawing Fonts and Colors
        mvarHidetabs = False                    ' Tabs are shown
        mvarPositionTop = False                 ' Position of tabs is displayed at the bottom
        mvarShrinkPagesToFit = True
        mvarTabsAreaStartInset = START_OFFSET
        mvarTabsAreaEndInset = END_OFFSET
        mvarBoldSelected = False
        mvarDrawSeperator = True
        mvarTabLook = TabLookEnum.tbaStandard
        mvarTextAlignment = StringAlignment.Center
        mvarTabBoxLineColor = SystemColors.ControlDark
        mvarTabBoxInnerColor = Color.White
        Dim altFont As Font = New Font("Tahoma", 10, FontStyle.Bold, GraphicsUnit.Point)
        ' The header is created once here and disposed together with the control.
        mvarSuperHeader = New SuperHeader("", altFont)
    End Sub

    ' Override the DefineBackColor function to setup some required colors
    Protected Overrides Sub DefineBackColor(ByVal MyNewColor As Color)
        MyBase.DefineBackColor(MyNewColor)
        ' The four shades are recomputed on every back colour change, and the tab borders read
        ' them at paint time.
        mvarBackLight = ControlPaint.Light(MyNewColor)
        mvarBackLightLight = ControlPaint.LightLight(MyNewColor)
        mvarBackDark = ControlPaint.Dark(MyNewColor)
        mvarBackDarkDark = ControlPaint.DarkDark(MyNewColor)
    End Sub

    ''' <summary>
    ''' Hidden from the property grid. The area is produced by the layout, so it is read only.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property PanelAreaRect() As Rectangle
        Get
            Return mvarPanelAreaRect
        End Get
    End Property

    ' OnPaint is an important painting subroutine which is called each time the control has to be drawn
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' The box, navigator, bar and toolbar looks paint themselves here. The document look
        ' paints nothing of its own, and only the standard look continues below.
        Select Case mvarTabLook
            Case TabLookEnum.tbaBox
                PaintForBox(e)
            Case TabLookEnum.tbaDocument
            Case TabLookEnum.tbaNavigator
                PaintForNavigator(e)
            Case TabLookEnum.tbaOutlookBar
                PaintForOutlook(e)
            Case TabLookEnum.tbaStandard
            Case TabLookEnum.tbaToolbar
                PaintForToolbar(e)
        End Select
        ' Only the standard look is drawn below
        If mvarTabLook <> TabLookEnum.tbaStandard Then Exit Sub
        '================================================================================
        ' Now check if the background needs to be drawn for standard tab view
        ' Fill the panel area
        Dim brush As SolidBrush = New SolidBrush(BackColor)
        If Not brush Is Nothing Then
            e.Graphics.FillRectangle(brush, mvarPanelAreaRect)
            ' fill in the tabs and the body section
            If Not mvarHidetabs Then
                Dim tabAreaBrush As SolidBrush = New SolidBrush(mvarTabAreaColor)
                If Not tabAreaBrush Is Nothing Then
                    e.Graphics.FillRectangle(tabAreaBrush, mvarPanelTabsRect)
                    tabAreaBrush.Dispose()
                End If
            End If
            brush.Dispose()
        End If
        If mvarDrawBorder Then
            Dim pen As Pen = New Pen(mvarDrawBorderColor)
            If Not pen Is Nothing Then
                e.Graphics.DrawRectangle(pen, 0, 0, Me.Width - 1, Me.Height - 1)
                pen.Dispose()
            End If
        End If
        If mvarHidetabs = False Then
            Dim myX As Integer = mvarPanelTabsRect.Left
            Dim myY As Integer = mvarPanelTabsRect.Bottom - GetPositioninInt(PositionIndex.BorderTop)
            Dim myWidth As Integer = mvarPanelTabsRect.Right
            Dim myHeight As Integer = mvarPanelTabsRect.Bottom - GetPositioninInt(PositionIndex.BorderTop)
            ' A one-pixel divider separates tabs and pages. It runs along the bottom of the tabs
            ' area when tabs are on top, and along its top when they are at the bottom.
            If mvarPositionTop Then
                Using dividerPen As New Pen(mvarDrawBorderColor)
                    e.Graphics.DrawLine(dividerPen, myX, myY, myWidth, myHeight)
                End Using
                DrawTopTabPages(e, e.Graphics)
            Else
                myX = mvarPanelTabsRect.Left
                myY = mvarPanelTabsRect.Top - GetPositioninInt(PositionIndex.BorderBottom)
                myWidth = mvarPanelTabsRect.Right
                myHeight = mvarPanelTabsRect.Top - GetPositioninInt(PositionIndex.BorderBottom)
                Using dividerPen As New Pen(mvarDrawBorderColor)
                    e.Graphics.DrawLine(dividerPen, myX, myY, myWidth, myHeight)
                End Using
                DrawBottomTabPages(e, e.Graphics)
            End If
        End If
    End Sub

    'DrawTopTabPages draws tab pages on the top of the control
    Protected Overridable Sub DrawTopTabPages(ByVal e As PaintEventArgs, ByVal g As Graphics)
        'Return immediately if there are no pages to draw
        If mvarSuperPages Is Nothing Then Exit Sub
        If mvarSuperPages.Count <= 0 Then Exit Sub
        ' Get a pen for the borders
        Dim LightLight As New Pen(mvarBackLightLight)
        Dim BackPen As New Pen(Me.BackColor)
        Dim BackDark As New Pen(mvarBackDark)
        Dim BackDarkDark As New Pen(mvarBackDarkDark)
        ' Loop over all the pages drawing in the ones
        For Each page As SuperTabPage In mvarSuperPages
            ' Get the bounds for this tab page
            Dim rectTab As Rectangle = page.DrawBounds
            ' A selected tab takes the page BackColor, and its bottom row is redrawn in BackColor
            ' so it opens into the page body. Unselected tabs keep the tab area colour and a
            ' border line along their bottom.
            If page.Selected Then

                ' Fill a rectangle using background color of the parent so that back color of page is merged inside the active page
                Dim b As New SolidBrush(BackColor)
                Try
                    g.FillRectangle(b, rectTab)
                Finally
                    If Not b Is Nothing Then b.Dispose()
                End Try

                ' Get a pen for inside the rectangle
                g.DrawLine(BackPen, rectTab.Left, rectTab.Bottom, rectTab.Right + 1, rectTab.Bottom)

                ' Draw a line on the right side
                g.DrawLine(BackDarkDark, rectTab.Right, rectTab.Top, rectTab.Right, rectTab.Bottom - 1)

            Else
                ' Fill a rectangle using background color of the parent so that back color of page is merged inside the active page
                Dim b As New SolidBrush(mvarTabAreaColor)
                Try
                    g.FillRectangle(b, rectTab)
                Finally
                    If Not b Is Nothing Then b.Dispose()
                End Try
                ' Try to draw a line for the tabarea
                Using borderPen As New Pen(mvarDrawBorderColor)
                    g.DrawLine(borderPen, rectTab.Left, rectTab.Bottom - 1, rectTab.Right, rectTab.Bottom - 1)
                End Using
                ' The separator runs on the right edge of each unselected tab, from two pixels
                ' below its top to just above the pages gap.
                If mvarDrawSeperator Then
                    Dim p As New Pen(mvarTextInactiveColor)
                    Try
                        g.DrawLine(p, rectTab.Right, rectTab.Top + 2, rectTab.Right, rectTab.Bottom - GetPositioninInt(PositionIndex.PagesGapBottom) - 1)
                    Finally
                        If Not p Is Nothing Then p.Dispose()
                    End Try
                End If
            End If
            ' Draw the tab image and text
            Dim xDraw As Integer = rectTab.Left + GetPositioninInt(PositionIndex.BorderLeft)
            Dim xMax As Integer = rectTab.Right - GetPositioninInt(PositionIndex.BorderRight)
            DrawTabPicture(rectTab, page, g, xMax, xDraw)
            DrawTabText(rectTab, page, g, xMax, xDraw)
        Next
        LightLight.Dispose()
        BackPen.Dispose()
        BackDark.Dispose()
        BackDarkDark.Dispose()
    End Sub

    ' DrawBottomTabPages draws the tab pages on the bottom of the control
    Protected Overridable Sub DrawBottomTabPages(ByVal e As PaintEventArgs, ByVal g As Graphics)
        'Return immediately if there are no pages to draw
        If mvarSuperPages Is Nothing Then Exit Sub
        If mvarSuperPages.Count <= 0 Then Exit Sub
        ' Get a pen for the borders
        Dim LightLight As New Pen(mvarBackLightLight)
        Dim BackPen As New Pen(Me.BackColor)
        Dim BackDark As New Pen(mvarBackDark)
        Dim BackDarkDark As New Pen(mvarBackDarkDark)
        ' Loop over all the pages drawing in the ones
        For Each page As SuperTabPage In mvarSuperPages
            ' Get the bounds for this tab page
            Dim rectTab As Rectangle = page.DrawBounds
            ' The selected tab is lit on its left and dark on its bottom and right. Its top row is
            ' painted in BackColor so it joins the page area above.
            If page.Selected Then
                ' Fill a rectangle using background color of the parent so that back color of page is merged inside the active page
                Dim b As New SolidBrush(BackColor)
                If Not b Is Nothing Then
                    g.FillRectangle(b, rectTab)
                    b.Dispose()
                End If
                ' Draw the line for inside the rectangle
                g.DrawLine(LightLight, rectTab.Left, rectTab.Top - 1, rectTab.Left, rectTab.Bottom)
                ' Draw a line on bottomDark and also another on bottomDarkDark
                g.DrawLine(BackDarkDark, rectTab.Left + 1, rectTab.Bottom, rectTab.Right, rectTab.Bottom)
                ' Draw a line on the right side
                g.DrawLine(BackDarkDark, rectTab.Right, rectTab.Top - 1, rectTab.Right, rectTab.Bottom)
                ' Draw the top line
                g.DrawLine(BackPen, rectTab.Left + 1, rectTab.Top - 1, rectTab.Right - 1, rectTab.Top - 1)
            Else
                ' Fill a rectangle using background color of the parent so that back color of page is merged inside the active page
                Dim b As New SolidBrush(mvarTabAreaColor)
                If Not b Is Nothing Then
                    g.FillRectangle(b, rectTab)
                    b.Dispose()
                End If
                If mvarDrawSeperator Then
                    Dim p As New Pen(mvarTextInactiveColor)
                    g.DrawLine(p, rectTab.Right, rectTab.Top + 2, rectTab.Right, rectTab.Bottom - GetPositioninInt(PositionIndex.PagesGapBottom) - 1)
                    p.Dispose()
                End If
            End If
            ' Draw the tab image and text
            Dim xDraw As Integer = rectTab.Left + GetPositioninInt(PositionIndex.BorderLeft)
            Dim xMax As Integer = rectTab.Right - GetPositioninInt(PositionIndex.BorderRight)
            DrawTabPicture(rectTab, page, g, xMax, xDraw)
            DrawTabText(rectTab, page, g, xMax, xDraw)
        Next
        LightLight.Dispose()
        BackPen.Dispose()
        BackDark.Dispose()
        BackDarkDark.Dispose()
    End Sub

    ' DrawTabPicture draws the tab picture
    Protected Overridable Sub DrawTabPicture(ByVal rectTab As Rectangle, _
              ByVal page As SuperTabPage, _
              ByVal g As Graphics, _
              ByVal xMax As Integer, _
              ByRef xDraw As Integer)

        'Make sure we have an image to draw
        If page.ImageIndex <= -1 Then Exit Sub
        ' The image is copied so that MakeTransparent changes the copy, not the image list entry.
        ' The Finally disposes the copy on every path, including the Exit Sub below.
        Dim img As Bitmap = New Bitmap(mvarImageList.Images(page.ImageIndex))
        Try
            If Not img Is Nothing Then
                img.MakeTransparent()
                ' Bail now if no space
                If xDraw + GetPositioninInt(PositionIndex.ImageGapLeft) > xMax Then Exit Sub
                xDraw = xDraw + GetPositioninInt(PositionIndex.ImageGapLeft)
                Dim yDraw As Integer = rectTab.Top + GetPositioninInt(PositionIndex.ImageGapTop) + mvarImageGapTopExtra
                ' Only draw it if it will fit
                If xDraw + mvarImageWidth <= xMax Then
                    If Not img Is Nothing Then
                        g.DrawImage(img, New Rectangle(xDraw, yDraw, mvarImageWidth, mvarImageHeight))
                    End If
                    ' Update the draw pos to account for the image and the end gap
                    xDraw += mvarImageWidth + GetPositioninInt(PositionIndex.ImageGapRight)

                Else
                    ' Possibilty of drawing a partial image
                    Dim xWidth As Integer = xMax - xDraw
                    ' The destination points and the source rectangle both use xWidth, so the
                    ' image is cut off on the right rather than squeezed. With 10 pixels left for
                    ' a 16-pixel image, its left 10 columns are shown.
                    If xWidth > 0 Then
                        If Not img Is Nothing Then
                            g.DrawImage(img, _
                                New Point() {New Point(xDraw, yDraw), _
                                    New Point(xDraw + xWidth, yDraw), _
                                    New Point(xDraw, yDraw + mvarImageHeight)}, _
                                New Rectangle(0, 0, xWidth, mvarImageHeight), _
                                GraphicsUnit.Pixel)
                        End If
                        ' So that we don't draw text
                        xDraw = xMax
                    End If
                End If
            End If
        Finally
            If Not img Is Nothing Then img.Dispose()
        End Try
    End Sub

    ' DrawTabText draws the tab description text
    Protected Overridable Sub DrawTabText(ByVal rectTab As Rectangle, _
               ByVal page As SuperTabPage, _
               ByVal g As Graphics, _
               ByVal xMax As Integer, _
               ByVal xDraw As Integer)

        'Only draw the text if there is space left
        If xDraw >= xMax Then Exit Sub
        ' Get a Font for the tabpage
        Dim MyFont As Font = Me.Font
        Dim txtColor As Color
        If page.Selected Then

            ' Use the bold font ?
            If mvarBoldSelected Then MyFont = New Font(MyFont, FontStyle.Bold)
            ' Get a text color for the tabpage text
            txtColor = mvarTextColor
        Else
            ' Setup selected page text color
            txtColor = mvarTextInactiveColor
        End If

        ' Get a solid brush for the tabpage
        Dim fgBrush As New SolidBrush(txtColor)
        ' define a string format for the text drawing
        Dim fmt As New StringFormat()
        ' NoWrap keeps the title on one line, and the ellipsis trimming shortens it to the width
        ' left. HotkeyPrefix.Show draws an ampersand as an underline under the following letter.
        fmt.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
        fmt.Trimming = StringTrimming.EllipsisCharacter
        fmt.Alignment = mvarTextAlignment
        fmt.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show

        ' Add the modified top to the rectangle
        Dim yTop As Integer = rectTab.Top + GetPositioninInt(PositionIndex.ImageGapTop)
        ' The text box stops six pixels plus the bottom border above the tab's bottom edge.
        Dim yBottom As Integer = rectTab.Bottom - 6 - GetPositioninInt(PositionIndex.BorderBottom)
        yTop = yTop + GetPositioninInt(PositionIndex.TextOffset)
        ' Draw in the page text 
        xDraw = xDraw + GetPositioninInt(PositionIndex.TextGapLeft)


        ' Only draw the text if there is space left
        If (xDraw < xMax) Then
            ' Get a rectangle for the drawing
            Dim rect As Rectangle = New Rectangle(xDraw, yTop, xMax - xDraw, yBottom - yTop)
            ' Draw the text
            g.DrawString(page.Title, MyFont, fgBrush, rect, fmt)
        End If
        fgBrush.Dispose()
        fmt.Dispose()
        If Not MyFont Is Me.Font Then MyFont.Dispose()
    End Sub

    ' Return the index in the position array as defined in enum position index in integer
    Protected Overridable Function GetPositioninInt(ByVal MyPositionIndex As PositionIndex) As Integer
        ' mvarPosition is Shared, so every instance reads the same spacing table. The
        ' PositionIndex value is the array index.
        Return mvarPosition(MyPositionIndex)
    End Function

    '###################################################################################################################################################
    '######################################################################################################################################################
    '======================================================================================================================================================
    ' Places where the value of index for selected page is called and the value is set as well
    Public Overrides Property SelectedPageIndex() As Integer
        Get
            Return mvarSelectedPageIndex
        End Get

        Set(ByVal Value As Integer)
            ' Set index to the tabpage that has index
            '     We do this here so that we can reset the focus details
            '    It is up to the Selection handlers to actually change the selected tabpage
            If Value < 0 Or Value >= mvarSuperPages.Count Then Exit Property
            ' Ok now we can proceed to set the value
            If mvarSelectedPageIndex <> Value Then
                ' SelectionChanging is raised while the old page is still selected and shown, so
                ' handlers can still read the outgoing page.
                OnSelectionChanging(EventArgs.Empty)

                ' Reset the focus information for the currently selected page
                If mvarSelectedPageIndex <> -1 Then
                    ' The old page is deselected before the index moves, so its focused child is
                    ' recorded while the old index still points at it.
                    DeselectPage(mvarSuperPages.Item(mvarSelectedPageIndex))
                End If
                mvarSelectedPageIndex = Value

                ' Select the newly active page
                If mvarSelectedPageIndex <> -1 Then
                    SelectPage(mvarSuperPages.Item(mvarSelectedPageIndex))
                    ' Need to make sure that the page is visible
                    If mvarSelectedPageIndex < mvarStartPageIndex Then
                        mvarStartPageIndex = mvarSelectedPageIndex
                    End If
                End If

                ' SelectionChanged comes after the new page is shown and focused, but before the
                ' layout is recalculated.
                OnSelectionChanged(EventArgs.Empty)
                Recalculate()
                Invalidate()
            End If
        End Set
    End Property

    ' SelectedTabPage returns the reference to the currently selected page or nothing
    Public Overrides Property SelectedTabPage() As SuperTabPage
        Get
            ' -1 means nothing is selected, as with an empty collection or straight after a clear.
            If mvarSelectedPageIndex = -1 Then Return Nothing
            Return mvarSuperPages.Item(mvarSelectedPageIndex)
        End Get

        Set(ByVal Value As SuperTabPage)
            ' Nothing, and pages that are not in this control's collection, are ignored.
            If Not Value Is Nothing Then
                Dim index As Integer = mvarSuperPages.IndexOf(Value)

                If index <> -1 Then SelectedPageIndex = index
            End If
        End Set
    End Property

    ' Hide Tabs or not to hide ?
    Public Property HideTabs() As Boolean
        Get
            Return mvarHidetabs
        End Get

        Set(ByVal Value As Boolean)
            ' Each setter in this group does nothing when the value is unchanged. A change
            ' recalculates the layout before repainting.
            If Not (mvarHidetabs = Value) Then
                mvarHidetabs = Value
                ' Adjust the bounds
                Recalculate()
                ' Redraw
                Me.Invalidate()
            End If
        End Set
    End Property
    ' Property to select the selected tabs font as bold
    Public Property BoldSelected() As Boolean
        Get
            Return mvarBoldSelected
        End Get

        Set(ByVal Value As Boolean)
            If Not (mvarBoldSelected = Value) Then
                mvarBoldSelected = Value
                ' Adjust the bounds
                Recalculate()
                ' Redraw
                Me.Invalidate()
            End If
        End Set
    End Property

    ' Property to position the tab on the top of control
    Public Property PositionTop() As Boolean
        Get
            Return mvarPositionTop
        End Get

        Set(ByVal Value As Boolean)
            If Not (mvarPositionTop = Value) Then
                mvarPositionTop = Value
                ' Adjust the bounds
                Recalculate()
                ' Redraw
                Me.Invalidate()
            End If
        End Set
    End Property

    ' Property to determine if pages are shrunk down to fit size of the control
    Public Property ShrinkPagesToFit() As Boolean
        Get
            Return mvarShrinkPagesToFit
        End Get

        Set(ByVal Value As Boolean)
            If Not (mvarShrinkPagesToFit = Value) Then
                mvarShrinkPagesToFit = Value
                ' Adjust the bounds
                Recalculate()
                ' Redraw
                Me.Invalidate()
            End If
        End Set
    End Property

    ' Property to allow seperator to be drawn on last tabpage on tabbing
    Public Property DrawSeperator() As Boolean
        Get
            Return mvarDrawSeperator
        End Get

        Set(ByVal Value As Boolean)
            If Not (mvarDrawSeperator = Value) Then
                mvarDrawSeperator = Value
                ' Adjust the bounds
                Recalculate()
                ' Redraw
                Me.Invalidate()
            End If
        End Set
    End Property
    '======================================================================================================================================================
    ' TabLook for tab style
    Public Property TabLook() As TabLookEnum
        Get
            Return mvarTabLook
        End Get

        Set(ByVal Value As TabLookEnum)
            If Not (mvarTabLook = Value) Then
                mvarTabLook = Value
                ' Adjust the bounds
                Recalculate()
                ' Redraw
                Me.Invalidate()
            End If
        End Set
    End Property
    ' Text alignment for text drawn with text rendering in tabs
    Public Property TextAlignment() As StringAlignment
        Get
            Return mvarTextAlignment
        End Get

        Set(ByVal Value As StringAlignment)
            If Not (mvarTextAlignment = Value) Then
                mvarTextAlignment = Value
                ' Adjust the bounds
                Recalculate()
                ' Redraw
                Me.Invalidate()
            End If
        End Set
    End Property
    ' TabBoxLineColor for Border of tab box
    Public Property TabBoxLineColor() As Color
        Get
            Return mvarTabBoxLineColor
        End Get

        Set(ByVal Value As Color)
            ' Color.Equals also compares names, so a named colour and the same ARGB value count as
            ' different and still trigger a repaint.
            If Not mvarTabBoxLineColor.Equals(Value) Then
                mvarTabBoxLineColor = Value
                ' Adjust the bounds
                Recalculate()
                ' Redraw
                Me.Invalidate()
            End If
        End Set
    End Property
    ' TabBoxInnerColor for the interior of tab box
    Public Property TabBoxInnerColor() As Color
        Get
            Return mvarTabBoxInnerColor
        End Get

        Set(ByVal Value As Color)
            If Not mvarTabBoxInnerColor.Equals(Value) Then
                mvarTabBoxInnerColor = Value
                ' Adjust the bounds
                Recalculate()
                ' Redraw
                Me.Invalidate()
            End If
        End Set
    End Property
    ' HeaderStartColor for the heading start color
    Public Property HeaderStartColor() As Color
        Get
            Return mvarHeaderStartColor
        End Get

        Set(ByVal Value As Color)
            If Not mvarHeaderStartColor.Equals(Value) Then
                mvarHeaderStartColor = Value
                ' Adjust the bounds
                Recalculate()
                ' Redraw
                Me.Invalidate()
            End If
        End Set
    End Property

    ' HeaderEndColor for the heading end color
    Public Property HeaderEndColor() As Color
        Get
            Return mvarHeaderEndColor
        End Get

        Set(ByVal Value As Color)
            If Not mvarHeaderEndColor.Equals(Value) Then
                mvarHeaderEndColor = Value
                ' Adjust the bounds
                Recalculate()
                ' Redraw
                Me.Invalidate()
            End If
        End Set
    End Property

    ' HeaderForeColor for the heading drawing color  
    Public Property HeaderForeColor() As Color
        Get
            Return mvarHeaderForeColor
        End Get

        Set(ByVal Value As Color)
            If Not mvarHeaderForeColor.Equals(Value) Then
                mvarHeaderForeColor = Value
                ' Adjust the bounds
                Recalculate()
                ' Redraw
                Me.Invalidate()
            End If
        End Set
    End Property

    Public Property SuperHeaderType() As SuperHeaderTypeEnum
        Get
            Return mvarSuperHeaderType
        End Get

        Set(ByVal Value As SuperHeaderTypeEnum)
            If Not (mvarSuperHeaderType = Value) Then
                mvarSuperHeaderType = Value
                ' Adjust the bounds
                Recalculate()
                ' Redraw
                Me.Invalidate()
            End If
        End Set
    End Property

    '===========================================================================================
    ' Page collection maintainence functions used by programmer to manage the tabs
    '
    '=========================================================================================
    ' Called before the collection is cleared to prepare for a clear action
    Protected Overrides Sub OnPagesClearing()
        ' Need to uncurrent anything that is showing
        If mvarSelectedPageIndex <> -1 Then
            DeselectPage(mvarSuperPages.Item(mvarSelectedPageIndex))
            mvarSelectedPageIndex = -1
            mvarStartPageIndex = -1
        End If

        ' Run through the pages and remove any handlers
        If mvarSuperPages.Count > 0 Then
            ' Each page is taken out of the host panel and loses its focus and mouse handlers
            ' before the collection empties.
            For Each page As SuperTabPage In mvarSuperPages
                RemoveHandler page.PropertyChangeEvent, New SuperTabPage.PropertyChangeDelegate(AddressOf OnPagePropertyChanged)
                RemoveTabPage(page)
            Next
        End If
    End Sub

    ' Called to after the collection has been cleared to update the display
    Protected Overrides Sub OnPagesCleared()
        Recalculate()
        ' Both events are raised after the clear, so handlers of SelectionChanging here no longer
        ' see the old page.
        OnSelectionChanging(EventArgs.Empty)
        OnSelectionChanged(EventArgs.Empty)
        Invalidate()
    End Sub

    ' Called before a page is added in anticipation that it will be added
    Protected Overrides Sub OnPageInserting(ByVal MyIndex As Integer, ByVal MyPage As SuperTabPage)
        If mvarSelectedPageIndex <> -1 Then
            ' The selected index is shifted before the insert so it keeps pointing at the same
            ' page. With page 2 selected, inserting at 1 or at 2 moves the selection to 3, while
            ' inserting at 3 leaves it at 2.
            If mvarSelectedPageIndex >= MyIndex Then
                mvarSelectedPageIndex = mvarSelectedPageIndex + 1
            End If
        End If
    End Sub

    ' Called after a page has been added to update the display or whatever else
    Protected Overrides Sub OnPageInserted(ByVal MyIndex As Integer, ByVal MyPage As SuperTabPage)
        Dim handleSelection As Boolean

        ' Make sure that there is actually a page
        If MyPage Is Nothing Then Exit Sub


        ' Assume that select processing will not occur
        handleSelection = False

        ' Add a handler to the page and set the properties
        AddHandler MyPage.PropertyChangeEvent, New SuperTabPage.PropertyChangeDelegate(AddressOf OnPagePropertyChanged)
        AddTabPage(MyPage)

        ' Check if this page has been made selected
        If mvarSelectedPageIndex = -1 Or MyPage.Selected Then
            OnSelectionChanging(EventArgs.Empty)
            If mvarSelectedPageIndex <> -1 Then DeselectPage(mvarSuperPages.Item(mvarSelectedPageIndex))

            ' Update the selected index
            mvarSelectedPageIndex = mvarSuperPages.IndexOf(MyPage)
            ' The scroll start is only initialised here, from -1 to the first page.
            If mvarStartPageIndex = -1 Then mvarStartPageIndex = 0

            ' Do selection processing
            handleSelection = True
        End If

        If handleSelection Then
            ' Select the page and notify the change
            SelectPage(MyPage)
            OnSelectionChanged(EventArgs.Empty)
        End If

        Recalculate()
        Invalidate()
    End Sub

    ' Called before a page is removed so that we can unhook any handlers
    Protected Overrides Sub OnPageRemoving(ByVal MyIndex As Integer, ByVal MyPage As SuperTabPage)
        If MyPage Is Nothing Then Exit Sub

        ' Unhook the handler
        RemoveHandler MyPage.PropertyChangeEvent, New SuperTabPage.PropertyChangeDelegate(AddressOf OnPagePropertyChanged)
        RemoveTabPage(MyPage)
        ' The flag is cleared on every removal and set only when the selected page itself is being
        ' removed. OnPageRemoved raises SelectionChanged from it.
        mvarPageChanged = False


        ' Check if we need to change the active selection index value
        If mvarSelectedPageIndex = MyIndex Then
            ' SelectionChanging fires before the page leaves the collection, while the outgoing
            ' page can still be read.
            OnSelectionChanging(EventArgs.Empty)
            mvarPageChanged = True
            DeselectPage(MyPage)
        End If
    End Sub

    ' Called after a page is removed so that we can update the display
    Protected Overrides Sub OnPageRemoved(ByVal MyIndex As Integer, ByVal MyPage As SuperTabPage)
        If MyPage Is Nothing Then Exit Sub

        ' Adjust the start page
        If mvarStartPageIndex >= MyIndex Then
            mvarStartPageIndex -= 1

            If mvarStartPageIndex = -1 Then
                If mvarSuperPages.Count > 0 Then mvarStartPageIndex = 0
            End If
        End If

        ' Check if we need to change the active page
        If mvarSelectedPageIndex >= MyIndex Then
            ' Removing a page at or before the selection moves the index back one. With pages A,
            ' B, C and C selected, removing C selects B, and removing A keeps C selected at index
            ' 1. Removing a selected first page gives -1, which becomes 0 if a page is left.
            mvarSelectedPageIndex -= 1

            If mvarSelectedPageIndex = -1 Then
                If mvarSuperPages.Count > 0 Then mvarSelectedPageIndex = 0
            End If

            ' SelectPage also runs when the selection only moved down an index, so the same page
            ' is shown and focused again.
            If mvarSelectedPageIndex <> -1 Then SelectPage(mvarSuperPages.Item(mvarSelectedPageIndex))
        End If

        ' Fire the active tab event
        If mvarPageChanged Then
            mvarPageChanged = False
            OnSelectionChanged(EventArgs.Empty)
        End If

        Recalculate()
        Invalidate()
    End Sub

    ' Select a page and show its contents
    Protected Overrides Sub SelectPage(ByVal MyPage As SuperTabPage)
        MyPage.Selected = True
        ' A page carrying a Control shows that control. A page without one is itself the content.
        If Not MyPage.Control Is Nothing Then
            HandleShowingTabPage(MyPage, MyPage.Control)
        Else
            HandleShowingTabPage(MyPage, MyPage)
        End If
    End Sub

    ' Deselect a page, remember where the focus was and hide its contents
    Protected Overrides Sub DeselectPage(ByVal MyPage As SuperTabPage)
        MyPage.Selected = False
        If Not MyPage.Control Is Nothing Then
            ' StartFocus is only touched when mvarRecordFocus is set. Otherwise the value recorded
            ' earlier is kept.
            If mvarRecordFocus Then
                ' The focused child is read before Hide, because once hidden the control no longer
                ' contains the focus.
                If MyPage.Control.ContainsFocus Then
                    MyPage.StartFocus = FindFocus(MyPage.Control)
                Else
                    ' Clearing StartFocus makes the next selection focus the page content itself.
                    MyPage.StartFocus = Nothing
                End If
            End If
            MyPage.Control.Hide()
        Else
            If mvarRecordFocus Then
                If MyPage.ContainsFocus Then
                    MyPage.StartFocus = FindFocus(MyPage)
                Else
                    MyPage.StartFocus = Nothing
                End If
            End If
            MyPage.Hide()
        End If
    End Sub

    ' Place the page (or the control it carries) inside the host panel and hook the handlers
    Protected Overrides Sub AddTabPage(ByVal MyPage As SuperTabPage)
        ' Check parameters
        If MyPage Is Nothing Then Exit Sub
        ' Shown is reset so the one-time first-show step in HandleShowingTabPage runs again for
        ' this page.
        MyPage.Shown = False
        If Not MyPage.Control Is Nothing Then
            ' Content is hidden on arrival. Only SelectPage shows it.
            MyPage.Control.Hide()
            If TypeOf MyPage.Control Is Form Then
                Dim frm As Form = CType(MyPage.Control, Form)
                AddHandler frm.GotFocus, AddressOf OnPageEnter
                AddHandler frm.LostFocus, AddressOf OnPageLeave
                AddHandler frm.MouseEnter, AddressOf OnPageMouseEnter
                AddHandler frm.MouseLeave, AddressOf OnPageMouseLeave
                ' TopLevel must be False before the form gets a parent, since Windows Forms
                ' refuses to add a top-level form as a child control. Setting Parent also adds the
                ' form to the host panel's Controls.
                frm.TopLevel = False
                frm.Parent = mvarHostPanel
                frm.FormBorderStyle = FormBorderStyle.None
                ' Docking is switched off, and the content is sized to the host panel once, at the
                ' moment it is added.
                frm.Dock = DockStyle.None
                frm.Location = New Point(0, 0)
                frm.Size = mvarHostPanel.Size
            Else
                AddHandler MyPage.Control.GotFocus, AddressOf OnPageEnter
                AddHandler MyPage.Control.LostFocus, AddressOf OnPageLeave
                AddHandler MyPage.Control.MouseEnter, AddressOf OnPageMouseEnter
                AddHandler MyPage.Control.MouseLeave, AddressOf OnPageMouseLeave
                MyPage.Control.Dock = DockStyle.None
                MyPage.Control.Location = New Point(0, 0)
                MyPage.Control.Size = mvarHostPanel.Size
                mvarHostPanel.Controls.AddRange(New Control() {MyPage.Control})
            End If
            ' Only forms, panels and bare pages get the MouseDown handler. Other hosted controls
            ' do not.
            If TypeOf MyPage.Control Is Form Or TypeOf MyPage.Control Is Panel Then
                AddHandler MyPage.Control.MouseDown, AddressOf OnPageMouseDown
            End If
            ' RecursiveMonitor is called with True here and with False in RemoveTabPage. The two
            ' calls must stay paired.
            RecursiveMonitor(MyPage.Control, True)
        Else
            MyPage.Hide()
            AddHandler MyPage.GotFocus, AddressOf OnPageEnter
            AddHandler MyPage.LostFocus, AddressOf OnPageLeave
            AddHandler MyPage.MouseEnter, AddressOf OnPageMouseEnter
            AddHandler MyPage.MouseLeave, AddressOf OnPageMouseLeave
            MyPage.Dock = DockStyle.None
            AddHandler MyPage.MouseDown, AddressOf OnPageMouseDown
            RecursiveMonitor(MyPage, True)
            MyPage.Location = New Point(0, 0)
            MyPage.Size = mvarHostPanel.Size
            mvarHostPanel.Controls.AddRange(New Control() {MyPage})
        End If
    End Sub

    ' Take the page (or the control it carries) out of the host panel and remove the handlers
    Protected Overrides Sub RemoveTabPage(ByVal MyPage As SuperTabPage)
        ' Check parameters
        If MyPage Is Nothing Then Exit Sub
        If Not MyPage.Control Is Nothing Then
            RemovePageContent(MyPage.Control)
        Else
            RemovePageContent(MyPage)
        End If
    End Sub

    ' Take page content (a page's control, or the page itself) out of the host panel. Every handler
    ' attached in AddTabPage is detached here; a handler left behind would keep calling into this
    ' control from the removed content. Forms and other controls are taken out through different
    ' ControlHelper calls, matching how AddTabPage placed them.
    Private Sub RemovePageContent(ByVal MyContent As Control)
        RecursiveMonitor(MyContent, False)
        RemoveHandler MyContent.MouseDown, AddressOf OnPageMouseDown
        RemoveHandler MyContent.GotFocus, AddressOf OnPageEnter
        RemoveHandler MyContent.LostFocus, AddressOf OnPageLeave
        RemoveHandler MyContent.MouseEnter, AddressOf OnPageMouseEnter
        RemoveHandler MyContent.MouseLeave, AddressOf OnPageMouseLeave
        If TypeOf MyContent Is Form Then
            ControlHelper.RemoveForm(mvarHostPanel, CType(MyContent, Form))
        Else
            ControlHelper.Remove(mvarHostPanel.Controls, MyContent)
        End If
    End Sub

    ' Change to the given page if it is not already selected
    Protected Overrides Sub ChangePage(ByVal MyPage As SuperTabPage)
        ' IndexOf gives -1 for a page not in the collection, and the SelectedPageIndex setter
        ' rejects -1, so such a page is ignored.
        Dim index As Integer = mvarSuperPages.IndexOf(MyPage)
        If mvarSelectedPageIndex <> index Then SelectedPageIndex = index
    End Sub

    Protected Overrides Sub ChangePageVisible(ByVal MyPage As SuperTabPage)
        ChangePageVisible(mvarSuperPages.IndexOf(MyPage))
    End Sub

    Protected Overrides Sub ChangePageVisible(ByVal MyIndex As Integer)
    End Sub

    ' Show the page contents and restore the focus
    Protected Overrides Sub HandleShowingTabPage(ByVal MyPage As SuperTabPage, ByVal MyControl As Control)
        ' The first-show step runs once per page, until AddTabPage resets Shown.
        If Not MyPage.Shown Then
            ' The test matches only an object whose exact type is Form, so a class derived from
            ' Form skips this step. A matching form with font scaling is shown and hidden once
            ' before its first real show.
            If MyControl.GetType() Is GetType(Form) Then
                Dim frm As Form = CType(MyControl, Form)
                If Not frm Is Nothing AndAlso frm.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font Then
                    MyControl.Show()
                    MyControl.Hide()
                End If
            End If
            MyPage.Shown = True
        End If
        MyControl.Show()
        ' Focus returns to the child recorded by DeselectPage. When none was recorded, it goes to
        ' the content itself.
        If Not MyPage.StartFocus Is Nothing Then
            MyPage.StartFocus.Focus()
        Else
            MyControl.Focus()
        End If
    End Sub

    ' Monitor any changes in the SuperPage that are then notified to this control
    Protected Overrides Sub OnPagePropertyChanged(ByVal MyPage As SuperTabPage, ByVal MyProperty As Integer, ByVal oldValue As Object)
        Select Case MyProperty
            Case 11
                Recalculate()
                Me.Invalidate()
            Case 12
                ' The page control was replaced
                Dim oldControl As Control = CType(oldValue, Control)
                If Not oldControl Is Nothing Then
                    RemovePageContent(oldControl)
                Else
                    RemovePageContent(MyPage)
                End If
                AddTabPage(MyPage)
                If mvarSelectedPageIndex <> -1 Then
                    ' The new content is shown straight away only when this page is the selected
                    ' one.
                    If MyPage Is mvarSuperPages.Item(mvarSelectedPageIndex) Then SelectPage(MyPage)
                End If
                Recalculate()
                Me.Invalidate()
            Case 13
                Recalculate()
                Me.Invalidate()
            Case 14
                ' If the page is selected then change the page
                If MyPage.Selected Then
                    ChangePage(MyPage)
                    ChangePageVisible(MyPage)
                End If
            Case 15
        End Select
    End Sub

    '===============================================================================================
    ' DoMouseUp and DoMouseDown handles the mouse actions when user clicks on the tab control
    Friend Overrides Sub DoMouseUp(ByVal e As MouseEventArgs)
        If mvarTabLook = TabLookEnum.tbaNavigator Then
            DoMouseUpForNavigator(e)
        End If
    End Sub

    ' Handle mouse when the user clicks stuff on the (not) window
    Friend Overrides Sub DoMouseDown(ByVal e As MouseEventArgs)
        ' First Check if we are under the Navigator Thumb in which case the it is handled by DoMouseDownForNavigator
        If mvarTabLook = TabLookEnum.tbaNavigator Then
            DoMouseDownForNavigator(e)
        Else
            If mvarSuperPages.Count > 0 Then
                ' Hit test all the tab pages
                If DesignMode Then
                    ' Doing design mode selection
                    For Each page As SuperTabPage In mvarSuperPages
                        Dim rect As Rectangle = page.DrawBounds
                        ' In design mode any mouse button selects. The clicked page becomes the
                        ' designer's selected component and is shown, and the loop keeps checking
                        ' the remaining tabs.
                        If rect.Contains(e.X, e.Y) Then
                            Dim selectionService As ISelectionService = CType(GetService(GetType(ISelectionService)), ISelectionService)
                            ' Set the selection
                            Dim selection As ArrayList = New ArrayList
                            selection.Add(page)
                            selectionService.SetSelectedComponents(selection)
                            ChangePage(page)
                        End If
                    Next
                Else
                    ' Doing runtime selection
                    For Each page As SuperTabPage In mvarSuperPages
                        Dim rect As Rectangle = page.DrawBounds
                        If rect.Contains(e.X, e.Y) Then
                            ' At run time only the left button changes the page, and the first tab
                            ' whose bounds contain the point wins.
                            If e.Button = MouseButtons.Left Then
                                ' Change the page if required
                                ChangePage(page)
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Sub

    ' We override the DoMouseMove Code here for the Navigator Style
    Friend Overrides Sub DoMouseMove(ByVal e As MouseEventArgs)
        If mvarTabLook = TabLookEnum.tbaNavigator Then
            DoMouseMoveForNavigator(e)
        End If
    End Sub

    ' We override the DoMouseLEave Code here for the Navigator Style
    Friend Overrides Sub DoMouseLeave(ByVal e As EventArgs)
        If mvarTabLook = TabLookEnum.tbaNavigator Then
            DoMouseLeaveForNavigator(e)
        End If
    End Sub

    ' Mouse Leave Actions for the Navigator

    Protected Overridable Sub DoMouseLeaveForNavigator(ByVal e As EventArgs)
        ' Leaving the control ends any press or thumb drag, so coming back in with the button
        ' still down does not continue it.
        MouseDownNow = False
        ThumbMoving = False
        Me.Cursor = Cursors.Default
    End Sub

    '=====================================================================================================
    ' Return the total width required for displaying a page with attached image
    Private Function GetRequiredTabSpace(ByVal g As Graphics, ByVal MyPage As SuperTabPage) As Integer
        ' Calculate that white space first
        Dim total As Integer = GetPositioninInt(PositionIndex.BorderLeft)
        ' Both borders are always counted, so a page with no image and an empty title still needs
        ' BorderLeft + BorderRight.
        total = total + GetPositioninInt(PositionIndex.BorderRight)
        ' Check for image which needs to be drawn
        If MyPage.HasImage() Then
            total = total + GetPositioninInt(PositionIndex.ImageGapLeft)
            total = total + mvarImageWidth
            total = total + GetPositioninInt(PositionIndex.ImageGapRight)
        End If
        ' Now add any text that needs to be displayed
        If MyPage.Title.Length > 0 Then
            Dim MyFont As Font = Me.Font
            Dim textSize As SizeF = g.MeasureString(MyPage.Title, MyFont)
            ' The +1 covers the fraction CInt drops when it rounds the measured width. A title
            ' measured at 57.4 pixels reserves 57 + 1 = 58 pixels after the text gap.
            total = total + (GetPositioninInt(PositionIndex.TextGapLeft) + CInt(textSize.Width) + 1)
        End If
        ' And now return the total required size
        Return total
    End Function

    ' Recalculate the total required space for the tab headers
    Private Function GetTotalRequiredSpace(ByVal g As Graphics) As Integer
        If mvarSuperPages Is Nothing Then Return 0
        If mvarSuperPages.Count <= 0 Then Return 0
        Dim total As Integer = 0
        For Each page As SuperTabPage In mvarSuperPages
            total = total + GetRequiredTabSpace(g, page)
            ' Each tab reserves two pixels on top of its own required space. Three tabs needing
            ' 50, 60 and 70 give 50 + 2 + 60 + 2 + 70 + 2 = 186.
            total = total + 2
        Next
        Return total
    End Function

    ' Calculates the visual positions and visual BOUNDS of the tabs on the top
    Protected Overridable Sub CalculateTopTabRect(ByVal MyStart As Integer, ByVal MyEnd As Integer, ByVal MyMaxWidth As Integer, ByVal MyMinTabRect As Rectangle)
        Dim index As Integer
        Dim g As Graphics = Me.CreateGraphics()
        If Not mvarSuperPages Is Nothing AndAlso mvarSuperPages.Count > 0 Then
            ' Initialize all the pages first
            For index = 0 To mvarSuperPages.Count - 1
                ' Pages before mvarStartPageIndex start from an empty rectangle instead of the
                ' minimum size. Every later page starts from MyMinTabRect.
                If index < mvarStartPageIndex Then
                    mvarSuperPages.Item(index).DrawBounds = mvarNullPosition
                Else
                    mvarSuperPages.Item(index).DrawBounds = MyMinTabRect
                End If
            Next
            ' Each tab costs its minimum width plus the one-pixel gap that the placement loop
            ' below also adds. With 300 pixels, four pages and a 40-pixel minimum, 300 - 4 * 41 =
            ' 136 pixels remain to share out.
            MyMaxWidth = MyMaxWidth - mvarSuperPages.Count * (MyMinTabRect.Width + 1)
            ' If we have space left we will expand the pages
            If MyMaxWidth > 0 Then
                Dim maxExpand As Integer
                If mvarShrinkPagesToFit Then
                    ' The spare width is split evenly into a cap per page, so 136 / 4 gives 34.
                    ' CInt rounds halves to the even integer: 10 / 4 = 2.5 becomes 2 and 14 / 4 =
                    ' 3.5 becomes 4. The caps can therefore add up to a little more or less than
                    ' the spare width.
                    maxExpand = CInt(MyMaxWidth / mvarSuperPages.Count)
                Else
                    ' Without shrinking, the cap of 999 lets every tab take its full required
                    ' width, even when the tabs then run past MyMaxWidth.
                    maxExpand = 999
                End If
                ' Expand each page to get the width it needs
                For Each page As SuperTabPage In mvarSuperPages
                    Dim rectTab As Rectangle = page.DrawBounds
                    ' A page that needs less than the minimum gets a negative expand. Its tab ends
                    ' up narrower than MyMinTabRect, and the difference is added back to
                    ' MyMaxWidth.
                    Dim expand As Integer = GetRequiredTabSpace(g, page) - rectTab.Width
                    If expand > maxExpand Then expand = maxExpand
                    rectTab.Width = rectTab.Width + expand
                    page.DrawBounds = rectTab
                    MyMaxWidth = MyMaxWidth - expand
                Next
            End If
            ' Now setup the starting position further right for each page
            For Each page As SuperTabPage In mvarSuperPages
                Dim rectTab As Rectangle = page.DrawBounds
                ' Tabs are placed left to right from MyStart in collection order, with a one-pixel
                ' gap after each. Widths of 41, 60 and 30 starting at 3 give X positions 3, 45 and
                ' 106.
                rectTab.X = MyStart
                page.DrawBounds = rectTab
                MyStart = MyStart + (rectTab.Width + 1)
            Next
        End If
        g.Dispose()
    End Sub

    ' Calculates the visual positions and visual BOUNDS of the tabs on the bottom, mirror image of TOP
    Protected Overridable Sub CalculateBottomTabRect(ByVal MyStart As Integer, ByVal MyEnd As Integer, ByVal MyMaxWidth As Integer, ByVal MyMinTabRect As Rectangle)
        Dim index As Integer
        Dim g As Graphics = Me.CreateGraphics()
        If Not mvarSuperPages Is Nothing AndAlso mvarSuperPages.Count > 0 Then
            ' Initialize all the pages first
            For index = 0 To mvarSuperPages.Count - 1
                If index < mvarStartPageIndex Then
                    mvarSuperPages.Item(index).DrawBounds = mvarNullPosition
                Else
                    mvarSuperPages.Item(index).DrawBounds = MyMinTabRect
                End If
            Next
            ' The bottom layout uses exactly the same width arithmetic as the top one. Any
            ' vertical difference comes only from the MyMinTabRect passed in.
            MyMaxWidth = MyMaxWidth - mvarSuperPages.Count * (MyMinTabRect.Width + 1)
            ' If we have space left we will expand the pages
            If MyMaxWidth > 0 Then
                Dim maxExpand As Integer
                If mvarShrinkPagesToFit Then
                    maxExpand = CInt(MyMaxWidth / mvarSuperPages.Count)
                Else
                    maxExpand = 999
                End If
                ' Expand each page to get the width it needs
                For Each page As SuperTabPage In mvarSuperPages
                    Dim rectTab As Rectangle = page.DrawBounds
                    Dim expand As Integer = GetRequiredTabSpace(g, page) - rectTab.Width
                    If expand > maxExpand Then expand = maxExpand
                    rectTab.Width = rectTab.Width + expand
                    page.DrawBounds = rectTab
                    MyMaxWidth = MyMaxWidth - expand
                Next
            End If
            ' Now setup the starting position further right for each page
            For Each page As SuperTabPage In mvarSuperPages
                Dim rectTab As Rectangle = page.DrawBounds
                rectTab.X = MyStart
                page.DrawBounds = rectTab
                MyStart = MyStart + (rectTab.Width + 1)
            Next
        End If
        g.Dispose()
    End Sub

    ' Returns total height needed for displaying the tabs
    Private Function GetTabHeight() As Integer
        ' The height stacks from the top: top border, image gap and extra, image height, bottom
        ' extra and gap, bottom border, then the gap below the pages. Every tab gets this height
        ' whether or not it shows an image.
        Dim tabHeight As Integer = GetPositioninInt(PositionIndex.ImageGapTop)
        tabHeight = tabHeight + mvarImageGapTopExtra
        tabHeight = tabHeight + mvarImageHeight
        tabHeight = tabHeight + mvarImageGapBottomExtra
        tabHeight = tabHeight + GetPositioninInt(PositionIndex.ImageGapBottom)
        tabHeight = tabHeight + GetPositioninInt(PositionIndex.BorderBottom)
        Dim total As Integer = GetPositioninInt(PositionIndex.BorderTop)
        total = total + tabHeight
        total = total + GetPositioninInt(PositionIndex.PagesGapBottom)
        Return total
    End Function

    '===============================================================================================
    ' Code to handle painting for the standard type tabs
    Protected Overridable Sub PaintForStandard(ByVal e As PaintEventArgs)
    End Sub

    Protected Overridable Sub DrawBottomTabPagesStandard(ByVal g As Graphics)
    End Sub

    Protected Overridable Sub DrawTopTabPagesStandard(ByVal g As Graphics)
    End Sub

    Protected Overridable Sub DrawTabPictureStandard(ByVal rectTab As Rectangle, _
              ByVal page As SuperTabPage, _
              ByVal g As Graphics, _
              ByVal xMax As Integer, _
              ByRef xDraw As Integer)
    End Sub

    Protected Overridable Sub DrawTabTextStandard(ByVal rectTab As Rectangle, _
              ByVal page As SuperTabPage, _
              ByVal g As Graphics, _
              ByVal xMax As Integer, _
              ByRef xDraw As Integer)
    End Sub

    Protected Overridable Sub RecalculateForVS2005()
    End Sub

    '===============================================================================================
    ' Code to handle painting for the box type tabs
    Protected Overridable Sub PaintForBox(ByVal e As PaintEventArgs)
        ' Fill the panel area
        Dim brush As SolidBrush = New SolidBrush(BackColor)
        If Not brush Is Nothing Then
            e.Graphics.FillRectangle(brush, mvarPanelAreaRect)
            If Not mvarHidetabs Then
                Dim tabAreaBrush As SolidBrush = New SolidBrush(mvarTabAreaColor)
                If Not tabAreaBrush Is Nothing Then
                    e.Graphics.FillRectangle(tabAreaBrush, mvarPanelTabsRect)
                    tabAreaBrush.Dispose()
                End If
            End If
            brush.Dispose()
        End If
        If mvarDrawBorder Then
            Dim pen As Pen = New Pen(mvarDrawBorderColor)
            If Not pen Is Nothing Then
                e.Graphics.DrawRectangle(pen, 0, 0, Me.Width - 1, Me.Height - 1)
                pen.Dispose()
            End If
        End If
        If Not mvarHidetabs Then
            'Return immediately if there are no pages to draw
            If mvarSuperPages Is Nothing Then Exit Sub
            If mvarSuperPages.Count <= 0 Then Exit Sub
            ' Get a pen for the borders
            Dim LightLight As New Pen(mvarBackLightLight)
            Dim BackPen As New Pen(Me.BackColor)
            Dim BackDark As New Pen(mvarBackDark)
            Dim BackDarkDark As New Pen(mvarBackDarkDark)
            For Each page As SuperTabPage In mvarSuperPages
                Dim rectTab As Rectangle = page.DrawBounds
                Dim boxX As Integer
                Dim boxY As Integer
                Dim boxWidth As Integer
                Dim boxHeight As Integer
                ' With tabs on top the box starts one pixel lower and is one pixel shorter. With
                ' tabs at the bottom it keeps its top and loses two pixels of height.
                If mvarPositionTop Then
                    boxX = rectTab.X
                    boxY = rectTab.Y + 1
                    boxWidth = rectTab.Width
                    boxHeight = rectTab.Height - 1
                Else
                    boxX = rectTab.X
                    boxY = rectTab.Y
                    boxWidth = rectTab.Width
                    boxHeight = rectTab.Height - 2
                End If
                If page.Selected Then
                    ' Draw the box for the selected page
                    Using innerBrush As New SolidBrush(mvarTabBoxInnerColor)
                        e.Graphics.FillRectangle(innerBrush, New Rectangle(boxX, boxY, boxWidth, boxHeight))
                    End Using
                    ' The four border lines stop short of the corners, by one pixel on the
                    ' horizontal lines and two on the vertical ones, which leaves the corners
                    ' open.
                    Using boxPen As New Pen(mvarTabBoxLineColor)
                        e.Graphics.DrawLine(boxPen, boxX + 1, 1 + boxY, boxX + boxWidth - 1, 1 + boxY)
                        e.Graphics.DrawLine(boxPen, boxX, boxY + 2, boxX, boxHeight + boxY - 2)
                        e.Graphics.DrawLine(boxPen, boxX + 1, boxY + boxHeight - 1, boxX + boxWidth - 1, boxY + boxHeight - 1)
                        e.Graphics.DrawLine(boxPen, boxX + boxWidth, boxY + 2, boxX + boxWidth, boxHeight + boxY - 2)
                    End Using
                Else
                    Dim b As New SolidBrush(mvarTabAreaColor)
                    If Not b Is Nothing Then
                        e.Graphics.FillRectangle(b, New Rectangle(boxX, boxY, boxWidth, boxHeight))
                        b.Dispose()
                    End If
                    ' Draw the seperators off to the right of the tabpage
                    If mvarDrawSeperator Then
                        Dim p As New Pen(mvarTextInactiveColor)
                        e.Graphics.DrawLine(p, rectTab.Right, rectTab.Top + 2, rectTab.Right, rectTab.Bottom - GetPositioninInt(PositionIndex.PagesGapBottom) - 1)
                        p.Dispose()
                    End If
                End If
                ' Picture and text are laid out inside the box, one pixel right of its left edge
                ' and two pixels below its top.
                rectTab.X = boxX + 1
                rectTab.Y = 2 + boxY
                rectTab.Width = boxWidth
                rectTab.Height = boxHeight - 1
                ' Draw the tab image and text
                Dim xDraw As Integer = rectTab.Left + GetPositioninInt(PositionIndex.BorderLeft)
                Dim xMax As Integer = rectTab.Right - GetPositioninInt(PositionIndex.BorderRight)
                DrawTabPicture(rectTab, page, e.Graphics, xMax, xDraw)
                DrawTabText(rectTab, page, e.Graphics, xMax, xDraw)
            Next
            LightLight.Dispose()
            BackPen.Dispose()
            BackDark.Dispose()
            BackDarkDark.Dispose()
        End If
    End Sub

    '==============================================================================================
    ' Code to handle calculation and painting of PaintForDocument ( General HTML VIEW )
    Protected Overridable Sub RecalculateForDocument()
    End Sub

    Protected Overridable Sub PaintForDocument(ByVal e As PaintEventArgs)
    End Sub

    '==============================================================================================
    ' Code to handle painting for the outlook bar look
    Protected Overridable Sub PaintForOutlook(ByVal e As PaintEventArgs)
        Dim brush As SolidBrush = New SolidBrush(BackColor)
        If Not brush Is Nothing Then
            e.Graphics.FillRectangle(brush, mvarPanelAreaRect)
            brush.Dispose()
        End If
        If mvarDrawBorder Then
            Dim pen As Pen = New Pen(mvarDrawBorderColor)
            If Not pen Is Nothing Then
                e.Graphics.DrawRectangle(pen, 0, 0, Me.Width - 1, Me.Height - 1)
                pen.Dispose()
            End If
        End If
        If mvarSuperPages Is Nothing Then Exit Sub
        If mvarSuperPages.Count <= 0 Then Exit Sub
        ' Every tab gets the same raised border. The selected page is not drawn differently in
        ' this look.
        For Each page As SuperTabPage In mvarSuperPages
            Dim rectTab As Rectangle = page.DrawBounds
            e.Graphics.FillRectangle(New SolidBrush(BackColor), rectTab)
            ControlPaint.DrawBorder3D(e.Graphics, rectTab, Border3DStyle.RaisedInner)
            Dim xDraw As Integer = rectTab.Left + GetPositioninInt(PositionIndex.BorderLeft)
            Dim xMax As Integer = rectTab.Right - GetPositioninInt(PositionIndex.BorderRight)
            DrawTabPicture(rectTab, page, e.Graphics, xMax, xDraw)
            DrawTabText(rectTab, page, e.Graphics, xMax, xDraw)
        Next
    End Sub

    '==============================================================================================
    ' Code to handle painting for the toolbar look
    Protected Overridable Sub PaintForToolbar(ByVal e As PaintEventArgs)
        Dim brush As SolidBrush = New SolidBrush(BackColor)
        If Not brush Is Nothing Then
            e.Graphics.FillRectangle(brush, mvarPanelAreaRect)
            ' The tabs area is filled only when it has a size.
            If mvarPanelTabsRect.Width <> 0 AndAlso mvarPanelTabsRect.Height <> 0 Then
                Dim tabAreaBrush As SolidBrush = New SolidBrush(mvarTabAreaColor)
                If Not tabAreaBrush Is Nothing Then
                    e.Graphics.FillRectangle(tabAreaBrush, mvarPanelTabsRect)
                    tabAreaBrush.Dispose()
                End If
            End If
            brush.Dispose()
        End If
        If mvarDrawBorder Then
            Dim pen As Pen = New Pen(mvarDrawBorderColor)
            If Not pen Is Nothing Then
                e.Graphics.DrawRectangle(pen, 0, 0, Me.Width - 1, Me.Height - 1)
                pen.Dispose()
            End If
        End If
        If mvarSuperPages Is Nothing Then Exit Sub
        If mvarSuperPages.Count <= 0 Then Exit Sub
        For Each page As SuperTabPage In mvarSuperPages
            Dim rectBounds As Rectangle = page.DrawBounds
            ' The button face is inset two pixels at the top and bottom of the tab bounds.
            Dim rectTab As New Rectangle(rectBounds.X, rectBounds.Y + 2, rectBounds.Width, rectBounds.Height - 4)
            ' xDraw and xMax come from the full bounds, not from the inset face.
            Dim xDraw As Integer = rectBounds.Left + GetPositioninInt(PositionIndex.BorderLeft)
            Dim xMax As Integer = rectBounds.Right - GetPositioninInt(PositionIndex.BorderRight)
            If page.Selected Then
                e.Graphics.FillRectangle(New SolidBrush(SystemColors.InactiveCaptionText), rectTab)
                ControlPaint.DrawBorder(e.Graphics, rectTab, SystemColors.InactiveCaption, ButtonBorderStyle.Solid)
            Else
                ControlPaint.DrawBorder(e.Graphics, rectTab, SystemColors.InactiveCaption, ButtonBorderStyle.None)
            End If
            ' Only the picture is drawn in this look, so titles are never painted.
            DrawTabPicture(rectTab, page, e.Graphics, xMax, xDraw)
        Next
    End Sub

    '================================================================================================================================================
    ' Painting code for the Navigator Style
    Protected Overridable Sub PaintForNavigator(ByVal e As PaintEventArgs)
        Dim brush As SolidBrush = New SolidBrush(BackColor)
        If Not brush Is Nothing Then
            e.Graphics.FillRectangle(brush, 0, 0, Me.Width, Me.Height)
            brush.Dispose()
        End If
        If mvarDrawBorder Then
            Dim pen As Pen = New Pen(mvarDrawBorderColor)
            If Not pen Is Nothing Then
                e.Graphics.DrawRectangle(pen, 0, 0, Me.Width - 1, Me.Height - 1)
                pen.Dispose()
            End If
        End If
        ' Drawing the header should start after drawing the thumb
        DrawNavigatorTail(e, e.Graphics, ControlEvents.None)
        DrawNavigatorThumb(e, e.Graphics, ControlEvents.None)
        DrawNavigatorPages(e, e.Graphics, ControlEvents.None)
        DrawNavigatorHead(e, e.Graphics, ControlEvents.None)
    End Sub

    ' Draws the heading of the selected page
    Protected Overridable Sub DrawNavigatorHead(ByVal e As PaintEventArgs, ByVal g As Graphics, ByVal EventOf As Integer)
        If mvarSuperPages Is Nothing Then Exit Sub
        If mvarSuperPages.Count <= 0 Then Exit Sub
        Select Case EventOf
            Case ControlEvents.None
                For Each page As SuperTabPage In mvarSuperPages
                    ' Only the selected page's title reaches the header, so with nothing selected
                    ' no header is painted.
                    If page.Selected Then
                        ' The indent is the same for every header type.
                        mvarSuperHeader.Indent = 5
                        ' Fill the heading based on the the case
                        Select Case mvarSuperHeaderType
                            Case SuperHeaderTypeEnum.SHT_Dashboard
                                mvarSuperHeader.BackColor1 = Color.FromArgb(59, 135, 255)
                                mvarSuperHeader.BackColor2 = Color.FromArgb(49, 106, 197)
                                mvarSuperHeader.GradientMode = LinearGradientMode.Vertical
                                mvarSuperHeader.Text = page.Title
                                mvarSuperHeader.DrawBounds = mvarPanelHeadRect
                                mvarSuperHeader.ForeColor = mvarHeaderForeColor
                                mvarSuperHeader.CurveMode = CornerCurveMode.All
                                mvarSuperHeader.Curvature = 0
                                mvarSuperHeader.SuperHeaderType = SuperHeaderTypeEnum.SHT_Dashboard
                            Case SuperHeaderTypeEnum.SHT_Dark
                                mvarSuperHeader.BackColor1 = Color.FromArgb(42, 42, 42)
                                mvarSuperHeader.BackColor2 = Color.FromArgb(42, 42, 42)
                                mvarSuperHeader.GradientMode = LinearGradientMode.None
                                mvarSuperHeader.Text = page.Title
                                mvarSuperHeader.DrawBounds = mvarPanelHeadRect
                                mvarSuperHeader.ForeColor = Color.White
                                mvarSuperHeader.CurveMode = CornerCurveMode.All
                                mvarSuperHeader.Curvature = 0
                                mvarSuperHeader.SuperHeaderType = SuperHeaderTypeEnum.SHT_Dark
                            Case SuperHeaderTypeEnum.SHT_Light
                                mvarSuperHeader.BackColor1 = Color.FromArgb(59, 135, 255)
                                mvarSuperHeader.BackColor2 = Color.FromArgb(49, 106, 197)
                                ' This type uses the same two colours as the dashboard type, but
                                ' without a gradient.
                                mvarSuperHeader.GradientMode = LinearGradientMode.None
                                mvarSuperHeader.Text = page.Title
                                mvarSuperHeader.DrawBounds = mvarPanelHeadRect
                                mvarSuperHeader.ForeColor = mvarHeaderForeColor
                                mvarSuperHeader.CurveMode = CornerCurveMode.All
                                mvarSuperHeader.Curvature = 0
                                mvarSuperHeader.SuperHeaderType = SuperHeaderTypeEnum.SHT_Light
                            Case SuperHeaderTypeEnum.SHT_Layout
                                mvarSuperHeader.BackColor1 = Color.Silver
                                mvarSuperHeader.BackColor2 = Color.Gainsboro
                                mvarSuperHeader.GradientMode = LinearGradientMode.Vertical
                                mvarSuperHeader.Text = page.Title
                                mvarSuperHeader.DrawBounds = mvarPanelHeadRect
                                mvarSuperHeader.ForeColor = Color.Black
                                mvarSuperHeader.CurveMode = CornerCurveMode.All
                                mvarSuperHeader.Curvature = 0
                                mvarSuperHeader.SuperHeaderType = SuperHeaderTypeEnum.SHT_Layout
                            Case SuperHeaderTypeEnum.SHT_Layout_Active
                                mvarSuperHeader.BackColor1 = Color.Black
                                mvarSuperHeader.BackColor2 = Color.DarkGray
                                mvarSuperHeader.GradientMode = LinearGradientMode.Vertical
                                mvarSuperHeader.Text = page.Title
                                mvarSuperHeader.DrawBounds = mvarPanelHeadRect
                                mvarSuperHeader.ForeColor = Color.White
                                mvarSuperHeader.CurveMode = CornerCurveMode.All
                                mvarSuperHeader.Curvature = 0
                                mvarSuperHeader.SuperHeaderType = SuperHeaderTypeEnum.SHT_Layout_Active
                            ' Any other header type falls back to the dashboard look.
                            Case Else
                                mvarSuperHeader.BackColor1 = Color.FromArgb(59, 135, 255)
                                mvarSuperHeader.BackColor2 = Color.FromArgb(49, 106, 197)
                                mvarSuperHeader.GradientMode = LinearGradientMode.Vertical
                                mvarSuperHeader.Text = page.Title
                                mvarSuperHeader.DrawBounds = mvarPanelHeadRect
                                mvarSuperHeader.ForeColor = mvarHeaderForeColor
                                mvarSuperHeader.CurveMode = CornerCurveMode.All
                                mvarSuperHeader.Curvature = 0
                                mvarSuperHeader.SuperHeaderType = SuperHeaderTypeEnum.SHT_Dashboard
                        End Select
                        mvarSuperHeader.InvokePaint(e)
                    End If
                Next
            Case ControlEvents.OnMouseMove
            Case ControlEvents.OnMouseDown
        End Select
    End Sub

    ' Draws the text of a navigator page, centred vertically
    Protected Overridable Sub DrawNavigatorTabText(ByVal rectTab As Rectangle, _
               ByVal page As SuperTabPage, _
               ByVal g As Graphics, _
               ByVal xMax As Integer, _
               ByVal xDraw As Integer)

        'Only draw the text if there is space left
        If xDraw >= xMax Then Exit Sub
        ' Get a Font for the tabpage
        Dim MyFont As Font = Me.Font
        Dim txtColor As Color
        If page.Selected Then
            ' Use the bold font ?
            If mvarBoldSelected Then MyFont = New Font(MyFont, FontStyle.Bold)
            txtColor = mvarTextColor
        Else
            txtColor = mvarTextInactiveColor
        End If

        ' Get a solid brush for the tabpage
        Dim fgBrush As New SolidBrush(txtColor)
        ' define a string format for the text drawing
        Dim fmt As New StringFormat()
        fmt.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
        fmt.Trimming = StringTrimming.EllipsisCharacter
        fmt.Alignment = mvarTextAlignment
        fmt.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show

        Dim yTop As Integer = rectTab.Top + GetPositioninInt(PositionIndex.ImageGapTop)
        Dim yBottom As Integer = rectTab.Bottom - 6 - GetPositioninInt(PositionIndex.BorderBottom)
        yTop = yTop + GetPositioninInt(PositionIndex.TextOffset)
        xDraw = xDraw + GetPositioninInt(PositionIndex.TextGapLeft)

        ' Only draw the text if there is space left
        If (xDraw < xMax) Then
            ' The text is centred on the tab height instead of being placed from ImageGapTop. With
            ' Y 100, height 30 and a 15-pixel font, the box starts at 100 + 15 - 8 = 107, because
            ' CInt rounds 7.5 to the even number 8.
            Dim yMiddle As Integer = rectTab.Y + CInt(rectTab.Height / 2) - CInt(MyFont.Height / 2)
            ' The box height still comes from the gap-based yTop and yBottom above.
            Dim rect As Rectangle = New Rectangle(xDraw, yMiddle, xMax - xDraw, yBottom - yTop)
            g.DrawString(page.Title, MyFont, fgBrush, rect, fmt)
        End If
        fgBrush.Dispose()
        fmt.Dispose()
        If Not MyFont Is Me.Font Then MyFont.Dispose()
    End Sub

    ' Draws the picture of a navigator page, centred vertically
    Protected Overridable Sub DrawNavigatorTabPicture(ByVal rectTab As Rectangle, _
              ByVal page As SuperTabPage, _
              ByVal g As Graphics, _
              ByVal xMax As Integer, _
              ByRef xDraw As Integer)

        'Make sure we have an image to draw
        If page.ImageIndex <= -1 Then Exit Sub
        Dim img As Bitmap = New Bitmap(mvarImageList.Images(page.ImageIndex))
        Try
            If Not img Is Nothing Then
                img.MakeTransparent()
                ' Bail now if no space
                If xDraw + GetPositioninInt(PositionIndex.ImageGapLeft) > xMax Then Exit Sub
                xDraw = xDraw + GetPositioninInt(PositionIndex.ImageGapLeft)
                Dim yDraw As Integer = rectTab.Top + GetPositioninInt(PositionIndex.ImageGapTop) + mvarImageGapTopExtra
                ' Only draw it if it will fit
                If xDraw + mvarImageWidth <= xMax Then
                    If Not img Is Nothing Then
                        ' Centring uses the bitmap's own height, while the drawn height is
                        ' mvarImageHeight. The two only line up when they are equal.
                        Dim yMiddle As Integer = rectTab.Y + CInt(rectTab.Height / 2) - CInt(img.Height / 2)
                        g.DrawImage(img, New Rectangle(xDraw, yMiddle, mvarImageWidth, mvarImageHeight))
                    End If
                    ' Update the draw pos to account for the image and the end gap
                    xDraw += mvarImageWidth + GetPositioninInt(PositionIndex.ImageGapRight)
                Else
                    ' Possibilty of drawing a partial image
                    Dim xWidth As Integer = xMax - xDraw
                    If xWidth > 0 Then
                        If Not img Is Nothing Then
                            ' The cut-off image is placed at yDraw, not centred like the full one.
                            g.DrawImage(img, _
                                New Point() {New Point(xDraw, yDraw), _
                                    New Point(xDraw + xWidth, yDraw), _
                                    New Point(xDraw, yDraw + mvarImageHeight)}, _
                                New Rectangle(0, 0, xWidth, mvarImageHeight), _
                                GraphicsUnit.Pixel)
                        End If
                        ' So that we don't draw text
                        xDraw = xMax
                    End If
                End If
            End If
        Finally
            If Not img Is Nothing Then img.Dispose()
        End Try
    End Sub

    ' Draws the gradient of the active navigator page
    Private Sub DrawNavigatorActivePage(ByVal g As Graphics, ByVal MyRect As Rectangle)
        Using MyColors As New SuperGradientColors(Color.FromArgb(255, 255, 251), Color.FromArgb(255, 249, 227), Color.FromArgb(255, 242, 201), Color.FromArgb(255, 248, 181), Color.FromArgb(255, 252, 229), Color.FromArgb(255, 235, 166), Color.FromArgb(255, 230, 164), Color.FromArgb(255, 239, 191), Color.FromArgb(160, 188, 228), Color.FromArgb(121, 153, 194))
            ' A zero width or height is raised to one before drawing. MyRect is a copy of the
            ' caller's rectangle, so the caller's value is unchanged.
            If MyRect.Width = 0 Then MyRect.Width = MyRect.Width + 1
            If MyRect.Height = 0 Then MyRect.Height = MyRect.Height + 1
            ' The first pass fills the rectangle one pixel inside its edge.
            MyRect.Inflate(-1, -1)
            ' Each pass splits its rectangle into two halves, and the bottom one takes the extra
            ' pixel of an odd height. A height of 29 splits into 14 and 15.
            Dim halfHeight As Integer = CInt(MyRect.Height / 2)
            Dim rectTop As New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
            Dim rectBottom As New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
            Dim rectTopBrush As Rectangle = rectTop
            Dim rectBottomBrush As Rectangle = rectBottom
            ' Each gradient brush is one pixel larger on every side than the half it fills, so
            ' each fill stays within a single run of its gradient.
            rectTopBrush.Inflate(1, 1)
            rectBottomBrush.Inflate(1, 1)
            Dim insideTopBrush As New LinearGradientBrush(rectTopBrush, MyColors.InsideTop1, MyColors.InsideTop2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            Dim insideBottomBrush As New LinearGradientBrush(rectBottomBrush, MyColors.InsideBottom1, MyColors.InsideBottom2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            g.FillRectangle(insideTopBrush, rectTop)
            g.FillRectangle(insideBottomBrush, rectBottom)
            insideTopBrush.Dispose()
            insideBottomBrush.Dispose()
            halfHeight = CInt(MyRect.Height / 2)
            rectTop = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
            rectBottom = New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
            rectTopBrush = rectTop
            rectBottomBrush = rectBottom
            rectTopBrush.Inflate(1, 1)
            rectBottomBrush.Inflate(1, 1)
            Dim fillTopBrush As New LinearGradientBrush(rectTopBrush, MyColors.FillTop1, MyColors.FillTop2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            Dim fillBottomBrush As New LinearGradientBrush(rectBottomBrush, MyColors.FillBottom1, MyColors.FillBottom2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            ' The second pass fills one pixel further in, leaving a one-pixel rim of the first
            ' gradient. A 100 by 30 tab gives halves of 14 and 14 in the first pass and 13 and 13
            ' in the second.
            MyRect.Inflate(-1, -1)
            halfHeight = CInt(MyRect.Height / 2)
            rectTop = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
            rectBottom = New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
            g.FillRectangle(fillTopBrush, rectTop)
            g.FillRectangle(fillBottomBrush, rectBottom)
            fillTopBrush.Dispose()
            fillBottomBrush.Dispose()
        End Using
    End Sub

    ' Draws the gradient of an inactive navigator page for the current header type
    Private Sub DrawNavigatorInActivePage(ByVal g As Graphics, ByVal MyRect As Rectangle)
        ' This uses the same two-pass geometry as DrawNavigatorActivePage, with colours chosen by
        ' header type. A header type not listed here draws no gradient.
        Select Case SuperHeaderType
            Case SuperHeaderTypeEnum.SHT_Dashboard
                Using MyColors As New SuperGradientColors(Color.FromArgb(255, 255, 251), Color.FromArgb(196, 235, 255), Color.FromArgb(173, 219, 255), Color.FromArgb(193, 229, 255), Color.FromArgb(227, 239, 255), Color.FromArgb(196, 221, 255), Color.FromArgb(173, 209, 255), Color.FromArgb(193, 219, 255), Color.FromArgb(160, 188, 228), Color.FromArgb(121, 153, 194))
                    If MyRect.Width = 0 Then MyRect.Width = MyRect.Width + 1
                    If MyRect.Height = 0 Then MyRect.Height = MyRect.Height + 1
                    MyRect.Inflate(-1, -1)
                    Dim halfHeight As Integer = CInt(MyRect.Height / 2)
                    Dim rectTop As New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    Dim rectBottom As New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    Dim rectTopBrush As Rectangle = rectTop
                    Dim rectBottomBrush As Rectangle = rectBottom
                    rectTopBrush.Inflate(1, 1)
                    rectBottomBrush.Inflate(1, 1)
                    Dim insideTopBrush As New LinearGradientBrush(rectTopBrush, MyColors.InsideTop1, MyColors.InsideTop2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    Dim insideBottomBrush As New LinearGradientBrush(rectBottomBrush, MyColors.InsideBottom1, MyColors.InsideBottom2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    g.FillRectangle(insideTopBrush, rectTop)
                    g.FillRectangle(insideBottomBrush, rectBottom)
                    insideTopBrush.Dispose()
                    insideBottomBrush.Dispose()
                    halfHeight = CInt(MyRect.Height / 2)
                    rectTop = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    rectBottom = New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    rectTopBrush = rectTop
                    rectBottomBrush = rectBottom
                    rectTopBrush.Inflate(1, 1)
                    rectBottomBrush.Inflate(1, 1)
                    Dim fillTopBrush As New LinearGradientBrush(rectTopBrush, MyColors.FillTop1, MyColors.FillTop2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    Dim fillBottomBrush As New LinearGradientBrush(rectBottomBrush, MyColors.FillBottom1, MyColors.FillBottom2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    MyRect.Inflate(-1, -1)
                    halfHeight = CInt(MyRect.Height / 2)
                    rectTop = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    rectBottom = New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    g.FillRectangle(fillTopBrush, rectTop)
                    g.FillRectangle(fillBottomBrush, rectBottom)
                    fillTopBrush.Dispose()
                    fillBottomBrush.Dispose()
                End Using
            Case SuperHeaderTypeEnum.SHT_Dark
                ' This type passes one colour ten times, so its gradients come out flat.
                Using MyColors As New SuperGradientColors(Color.FromArgb(112, 112, 112), Color.FromArgb(112, 112, 112), Color.FromArgb(112, 112, 112), Color.FromArgb(112, 112, 112), Color.FromArgb(112, 112, 112), Color.FromArgb(112, 112, 112), Color.FromArgb(112, 112, 112), Color.FromArgb(112, 112, 112), Color.FromArgb(112, 112, 112), Color.FromArgb(112, 112, 112))
                    If MyRect.Width = 0 Then MyRect.Width = MyRect.Width + 1
                    If MyRect.Height = 0 Then MyRect.Height = MyRect.Height + 1
                    MyRect.Inflate(-1, -1)
                    Dim halfHeight As Integer = CInt(MyRect.Height / 2)
                    Dim rectTop As New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    Dim rectBottom As New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    Dim rectTopBrush As Rectangle = rectTop
                    Dim rectBottomBrush As Rectangle = rectBottom
                    rectTopBrush.Inflate(1, 1)
                    rectBottomBrush.Inflate(1, 1)
                    Dim insideTopBrush As New LinearGradientBrush(rectTopBrush, MyColors.InsideTop1, MyColors.InsideTop2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    Dim insideBottomBrush As New LinearGradientBrush(rectBottomBrush, MyColors.InsideBottom1, MyColors.InsideBottom2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    g.FillRectangle(insideTopBrush, rectTop)
                    g.FillRectangle(insideBottomBrush, rectBottom)
                    insideTopBrush.Dispose()
                    insideBottomBrush.Dispose()
                    halfHeight = CInt(MyRect.Height / 2)
                    rectTop = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    rectBottom = New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    rectTopBrush = rectTop
                    rectBottomBrush = rectBottom
                    rectTopBrush.Inflate(1, 1)
                    rectBottomBrush.Inflate(1, 1)
                    Dim fillTopBrush As New LinearGradientBrush(rectTopBrush, MyColors.FillTop1, MyColors.FillTop2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    Dim fillBottomBrush As New LinearGradientBrush(rectBottomBrush, MyColors.FillBottom1, MyColors.FillBottom2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    MyRect.Inflate(-1, -1)
                    halfHeight = CInt(MyRect.Height / 2)
                    rectTop = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    rectBottom = New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    g.FillRectangle(fillTopBrush, rectTop)
                    g.FillRectangle(fillBottomBrush, rectBottom)
                    fillTopBrush.Dispose()
                    fillBottomBrush.Dispose()
                End Using
            Case SuperHeaderTypeEnum.SHT_Light
                Using MyColors As New SuperGradientColors(Color.FromArgb(242, 242, 242), Color.FromArgb(242, 242, 242), Color.FromArgb(242, 242, 242), Color.FromArgb(242, 242, 242), Color.FromArgb(242, 242, 242), Color.FromArgb(242, 242, 242), Color.FromArgb(242, 242, 242), Color.FromArgb(242, 242, 242), Color.FromArgb(242, 242, 242), Color.FromArgb(242, 242, 242))
                    If MyRect.Width = 0 Then MyRect.Width = MyRect.Width + 1
                    If MyRect.Height = 0 Then MyRect.Height = MyRect.Height + 1
                    MyRect.Inflate(-1, -1)
                    Dim halfHeight As Integer = CInt(MyRect.Height / 2)
                    Dim rectTop As New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    Dim rectBottom As New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    Dim rectTopBrush As Rectangle = rectTop
                    Dim rectBottomBrush As Rectangle = rectBottom
                    rectTopBrush.Inflate(1, 1)
                    rectBottomBrush.Inflate(1, 1)
                    Dim insideTopBrush As New LinearGradientBrush(rectTopBrush, MyColors.InsideTop1, MyColors.InsideTop2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    Dim insideBottomBrush As New LinearGradientBrush(rectBottomBrush, MyColors.InsideBottom1, MyColors.InsideBottom2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    g.FillRectangle(insideTopBrush, rectTop)
                    g.FillRectangle(insideBottomBrush, rectBottom)
                    insideTopBrush.Dispose()
                    insideBottomBrush.Dispose()
                    halfHeight = CInt(MyRect.Height / 2)
                    rectTop = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    rectBottom = New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    rectTopBrush = rectTop
                    rectBottomBrush = rectBottom
                    rectTopBrush.Inflate(1, 1)
                    rectBottomBrush.Inflate(1, 1)
                    Dim fillTopBrush As New LinearGradientBrush(rectTopBrush, MyColors.FillTop1, MyColors.FillTop2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    Dim fillBottomBrush As New LinearGradientBrush(rectBottomBrush, MyColors.FillBottom1, MyColors.FillBottom2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    MyRect.Inflate(-1, -1)
                    halfHeight = CInt(MyRect.Height / 2)
                    rectTop = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    rectBottom = New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    g.FillRectangle(fillTopBrush, rectTop)
                    g.FillRectangle(fillBottomBrush, rectBottom)
                    fillTopBrush.Dispose()
                    fillBottomBrush.Dispose()
                End Using
            Case SuperHeaderTypeEnum.SHT_Layout
                Using MyColors As New SuperGradientColors(Color.FromArgb(228, 228, 228), Color.FromArgb(196, 196, 196), Color.FromArgb(216, 216, 216), Color.FromArgb(221, 221, 221), Color.FromArgb(244, 244, 244), Color.FromArgb(205, 205, 205), Color.FromArgb(192, 192, 192), Color.FromArgb(197, 197, 197), Color.FromArgb(160, 188, 228), Color.FromArgb(121, 153, 194))
                    If MyRect.Width = 0 Then MyRect.Width = MyRect.Width + 1
                    If MyRect.Height = 0 Then MyRect.Height = MyRect.Height + 1
                    MyRect.Inflate(-1, -1)
                    Dim halfHeight As Integer = CInt(MyRect.Height / 2)
                    Dim rectTop As New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    Dim rectBottom As New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    Dim rectTopBrush As Rectangle = rectTop
                    Dim rectBottomBrush As Rectangle = rectBottom
                    rectTopBrush.Inflate(1, 1)
                    rectBottomBrush.Inflate(1, 1)
                    Dim insideTopBrush As New LinearGradientBrush(rectTopBrush, MyColors.InsideTop1, MyColors.InsideTop2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    Dim insideBottomBrush As New LinearGradientBrush(rectBottomBrush, MyColors.InsideBottom1, MyColors.InsideBottom2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    g.FillRectangle(insideTopBrush, rectTop)
                    g.FillRectangle(insideBottomBrush, rectBottom)
                    insideTopBrush.Dispose()
                    insideBottomBrush.Dispose()
                    halfHeight = CInt(MyRect.Height / 2)
                    rectTop = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    rectBottom = New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    rectTopBrush = rectTop
                    rectBottomBrush = rectBottom
                    rectTopBrush.Inflate(1, 1)
                    rectBottomBrush.Inflate(1, 1)
                    Dim fillTopBrush As New LinearGradientBrush(rectTopBrush, MyColors.FillTop1, MyColors.FillTop2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    Dim fillBottomBrush As New LinearGradientBrush(rectBottomBrush, MyColors.FillBottom1, MyColors.FillBottom2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    MyRect.Inflate(-1, -1)
                    halfHeight = CInt(MyRect.Height / 2)
                    rectTop = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    rectBottom = New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    g.FillRectangle(fillTopBrush, rectTop)
                    g.FillRectangle(fillBottomBrush, rectBottom)
                    fillTopBrush.Dispose()
                    fillBottomBrush.Dispose()
                End Using
            Case SuperHeaderTypeEnum.SHT_Layout_Active
                Using MyColors As New SuperGradientColors(Color.FromArgb(224, 224, 224), Color.FromArgb(153, 153, 153), Color.FromArgb(178, 178, 178), Color.FromArgb(187, 187, 187), Color.FromArgb(239, 239, 239), Color.FromArgb(98, 98, 98), Color.FromArgb(89, 89, 89), Color.FromArgb(106, 106, 106), Color.FromArgb(160, 188, 228), Color.FromArgb(121, 153, 194))
                    If MyRect.Width = 0 Then MyRect.Width = MyRect.Width + 1
                    If MyRect.Height = 0 Then MyRect.Height = MyRect.Height + 1
                    MyRect.Inflate(-1, -1)
                    Dim halfHeight As Integer = CInt(MyRect.Height / 2)
                    Dim rectTop As New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    Dim rectBottom As New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    Dim rectTopBrush As Rectangle = rectTop
                    Dim rectBottomBrush As Rectangle = rectBottom
                    rectTopBrush.Inflate(1, 1)
                    rectBottomBrush.Inflate(1, 1)
                    Dim insideTopBrush As New LinearGradientBrush(rectTopBrush, MyColors.InsideTop1, MyColors.InsideTop2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    Dim insideBottomBrush As New LinearGradientBrush(rectBottomBrush, MyColors.InsideBottom1, MyColors.InsideBottom2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    g.FillRectangle(insideTopBrush, rectTop)
                    g.FillRectangle(insideBottomBrush, rectBottom)
                    insideTopBrush.Dispose()
                    insideBottomBrush.Dispose()
                    halfHeight = CInt(MyRect.Height / 2)
                    rectTop = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    rectBottom = New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    rectTopBrush = rectTop
                    rectBottomBrush = rectBottom
                    rectTopBrush.Inflate(1, 1)
                    rectBottomBrush.Inflate(1, 1)
                    Dim fillTopBrush As New LinearGradientBrush(rectTopBrush, MyColors.FillTop1, MyColors.FillTop2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    Dim fillBottomBrush As New LinearGradientBrush(rectBottomBrush, MyColors.FillBottom1, MyColors.FillBottom2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
                    MyRect.Inflate(-1, -1)
                    halfHeight = CInt(MyRect.Height / 2)
                    rectTop = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, halfHeight)
                    rectBottom = New Rectangle(MyRect.X, MyRect.Y + halfHeight, MyRect.Width, MyRect.Height - halfHeight)
                    g.FillRectangle(fillTopBrush, rectTop)
                    g.FillRectangle(fillBottomBrush, rectBottom)
                    fillTopBrush.Dispose()
                    fillBottomBrush.Dispose()
                End Using
        End Select
    End Sub

    ' Draws the pages of the navigator
    Protected Overridable Sub DrawNavigatorPages(ByVal e As PaintEventArgs, ByVal g As Graphics, ByVal EventOf As Integer)
        If mvarSuperPages Is Nothing Then Exit Sub
        If mvarSuperPages.Count <= 0 Then Exit Sub
        Select Case EventOf
            Case ControlEvents.None
                For Each page As SuperTabPage In mvarSuperPages
                    Dim rectTab As Rectangle = page.DrawBounds
                    Dim xDraw As Integer = rectTab.Left + GetPositioninInt(PositionIndex.BorderLeft)
                    Dim xMax As Integer = rectTab.Right - GetPositioninInt(PositionIndex.BorderRight)
                    ' Pages flagged PageIsVisible are drawn as full bars with gradient, border,
                    ' picture and title. The others appear as small picture-only boxes.
                    If page.PageIsVisible Then
                        Dim fillBrush As Brush = Nothing
                        ' This fill is painted over by the gradient drawn just below. For an
                        ' unknown header type the brush stays Nothing and the fill is skipped.
                        If page.Selected Then
                            fillBrush = New LinearGradientBrush(rectTab, Color.FromArgb(255, 255, 251), Color.FromArgb(255, 235, 166), 1.0F, False)
                        Else
                            Select Case SuperHeaderType
                                Case SuperHeaderTypeEnum.SHT_Dashboard
                                    fillBrush = New LinearGradientBrush(rectTab, Color.LightSteelBlue, Color.AliceBlue, 1.0F, False)
                                Case SuperHeaderTypeEnum.SHT_Dark
                                    fillBrush = New LinearGradientBrush(rectTab, Color.LightGray, Color.LightGray, 1.0F, False)
                                Case SuperHeaderTypeEnum.SHT_Light
                                    fillBrush = New LinearGradientBrush(rectTab, Color.WhiteSmoke, Color.WhiteSmoke, 1.0F, False)
                                Case SuperHeaderTypeEnum.SHT_Layout
                                    fillBrush = New LinearGradientBrush(rectTab, Color.Silver, Color.Gainsboro, 1.0F, False)
                                Case SuperHeaderTypeEnum.SHT_Layout_Active
                                    fillBrush = New LinearGradientBrush(rectTab, Color.Black, Color.DarkGray, 1.0F, False)
                            End Select
                        End If
                        If Not fillBrush Is Nothing Then
                            e.Graphics.FillRectangle(fillBrush, rectTab)
                            fillBrush.Dispose()
                        End If
                        If page.Selected Then
                            DrawNavigatorActivePage(g, rectTab)
                        Else
                            DrawNavigatorInActivePage(g, rectTab)
                        End If
                        Using borderPen As New Pen(Color.FromArgb(152, 186, 230))
                            g.DrawRectangle(borderPen, rectTab)
                        End Using
                        DrawNavigatorTabPicture(rectTab, page, e.Graphics, xMax, xDraw)
                        DrawNavigatorTabText(rectTab, page, e.Graphics, xMax, xDraw)
                    Else
                        ' The small box sits two pixels below the tab top and is three pixels
                        ' shorter.
                        Dim rectBox As New Rectangle(rectTab.X, rectTab.Y + 2, rectTab.Width, rectTab.Height - 3)
                        If page.Selected Then
                            Using boxBrush As Brush = New SolidBrush(SystemColors.InactiveCaptionText)
                                e.Graphics.FillRectangle(boxBrush, rectBox)
                            End Using
                            ControlPaint.DrawBorder(e.Graphics, rectBox, SystemColors.InactiveCaption, ButtonBorderStyle.Solid)
                        Else
                            ControlPaint.DrawBorder(e.Graphics, rectBox, SystemColors.InactiveCaption, ButtonBorderStyle.None)
                        End If
                        ' xDraw and xMax still come from the full tab bounds, not the small box.
                        DrawTabPicture(rectBox, page, e.Graphics, xMax, xDraw)
                    End If
                Next
            Case ControlEvents.OnMouseMove
            Case ControlEvents.OnMouseDown
        End Select
    End Sub

    ' Draws the tail (area of the tabs) of the navigator
    Protected Overridable Sub DrawNavigatorTail(ByVal e As PaintEventArgs, ByVal g As Graphics, ByVal EventOf As Integer)
        Select Case EventOf
            Case ControlEvents.None
                ' Only the dashboard type uses the configurable tab area colour, while the other
                ' types use fixed fills. Every type gets the same border colour.
                Select Case SuperHeaderType
                    Case SuperHeaderTypeEnum.SHT_Dashboard
                        Using tailBrush As Brush = New SolidBrush(mvarTabAreaColor)
                            g.FillRectangle(tailBrush, mvarPanelTabsRect)
                        End Using
                        ControlPaint.DrawBorder(e.Graphics, mvarPanelTabsRect, Color.FromArgb(152, 186, 230), ButtonBorderStyle.Solid)
                    Case SuperHeaderTypeEnum.SHT_Dark
                        Using tailBrush As Brush = New SolidBrush(Color.FromArgb(242, 242, 242))
                            g.FillRectangle(tailBrush, mvarPanelTabsRect)
                        End Using
                        ControlPaint.DrawBorder(e.Graphics, mvarPanelTabsRect, Color.FromArgb(152, 186, 230), ButtonBorderStyle.Solid)
                    Case SuperHeaderTypeEnum.SHT_Light
                        Using tailBrush As Brush = New SolidBrush(Color.WhiteSmoke)
                            g.FillRectangle(tailBrush, mvarPanelTabsRect)
                        End Using
                        ControlPaint.DrawBorder(e.Graphics, mvarPanelTabsRect, Color.FromArgb(152, 186, 230), ButtonBorderStyle.Solid)
                    Case SuperHeaderTypeEnum.SHT_Layout
                        Using tailBrush As Brush = New SolidBrush(Color.Gainsboro)
                            g.FillRectangle(tailBrush, mvarPanelTabsRect)
                        End Using
                        ControlPaint.DrawBorder(e.Graphics, mvarPanelTabsRect, Color.FromArgb(152, 186, 230), ButtonBorderStyle.Solid)
                    Case SuperHeaderTypeEnum.SHT_Layout_Active
                        Using tailBrush As Brush = New SolidBrush(Color.DarkGray)
                            g.FillRectangle(tailBrush, mvarPanelTabsRect)
                        End Using
                        ControlPaint.DrawBorder(e.Graphics, mvarPanelTabsRect, Color.FromArgb(152, 186, 230), ButtonBorderStyle.Solid)
                End Select
            Case ControlEvents.OnMouseMove
            Case ControlEvents.OnMouseDown
        End Select
    End Sub

    ' Draws the thumb of the navigator
    Protected Overridable Sub DrawNavigatorThumb(ByVal e As PaintEventArgs, ByVal g As Graphics, ByVal EventOf As Integer)
        Select Case EventOf
            Case ControlEvents.None
                Using thumbBrush As Brush = New SolidBrush(SystemColors.HotTrack)
                    g.FillRectangle(thumbBrush, mvarPanelThumbRect)
                End Using
            Case ControlEvents.OnMouseMove
            Case ControlEvents.OnMouseDown
        End Select
    End Sub

    ' Redraw the control after the thumb was moved
    Private Sub AdjustThumb(ByVal MyHeight As Integer)
        Me.SuspendLayout()
        Recalculate()
        Me.Invalidate()
        ' Sleep blocks the UI thread for 250 milliseconds while layout is suspended. No input or
        ' paint messages are handled during the pause.
        Sleep(250)
        ' ResumeLayout(False) resumes layout without forcing a pending layout pass.
        Me.ResumeLayout(False)
    End Sub

    ' Returns which part of the navigator lies under the cursor
    Private Function CursorPOS(Optional ByRef MyCursorPage As SuperTabPage = Nothing) As Integer
        ' Codes: 0 nothing, 1 thumb, 2 page area, 3 a tab (MyCursorPage is set), 4 tabs area, 5
        ' header. The tests run in that order, so the first match wins where areas overlap.
        Dim pt As Point = Me.PointToClient(System.Windows.Forms.Cursor.Position)
        ' With an empty tabs area the result is 0 everywhere, even over the header.
        If mvarPanelTabsRect.Width = 0 Or mvarPanelTabsRect.Height = 0 Then Return 0
        ' The thumb
        If pt.X >= mvarPanelThumbRect.X AndAlso pt.X < mvarPanelThumbRect.Right AndAlso pt.Y >= mvarPanelThumbRect.Y AndAlso pt.Y <= mvarPanelThumbRect.Bottom Then Return 1
        ' The page area
        If pt.X >= mvarPanelAreaRect.X AndAlso pt.X < mvarPanelAreaRect.Right AndAlso pt.Y >= mvarPanelAreaRect.Y AndAlso pt.Y <= mvarPanelAreaRect.Bottom Then Return 2
        ' One of the pages
        If mvarSuperPages.Count > 0 Then
            For Each page As SuperTabPage In mvarSuperPages
                Dim rectTab As Rectangle = page.DrawBounds
                If pt.X >= rectTab.X AndAlso pt.X < rectTab.Right AndAlso pt.Y >= rectTab.Y AndAlso pt.Y <= rectTab.Bottom Then
                    ' MyCursorPage is only written on a tab hit. Otherwise the caller's value is
                    ' left as it was.
                    MyCursorPage = page
                    Return 3
                End If
            Next
        End If
        ' The tabs area
        If pt.X >= mvarPanelTabsRect.X AndAlso pt.X < mvarPanelTabsRect.Right AndAlso pt.Y >= mvarPanelTabsRect.Y AndAlso pt.Y <= mvarPanelTabsRect.Bottom Then Return 4
        ' The heading
        If pt.X >= mvarPanelHeadRect.X AndAlso pt.X < mvarPanelHeadRect.Right AndAlso pt.Y >= mvarPanelHeadRect.Y AndAlso pt.Y <= mvarPanelHeadRect.Bottom Then Return 5
        Return 0
    End Function

    '================================================================================================================================
    Protected Overridable Sub DrawHeaderText(ByVal rectTab As Rectangle, _
               ByVal page As SuperTabPage, _
               ByVal g As Graphics, _
               ByVal xMax As Integer, _
               ByVal xDraw As Integer)


        ' Get a Font for the tabpage
        Dim MyFont As Font = mvarSuperHeader.Font
        Dim txtColor As Color
        txtColor = mvarSuperHeader.ForeColor
        ' Get a solid brush for the tabpage
        Dim fgBrush As New SolidBrush(txtColor)
        ' define a string format for the text drawing
        Dim fmt As New StringFormat()
        fmt.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
        fmt.Trimming = StringTrimming.EllipsisCharacter
        ' Header text is always left-aligned, in the header's own font and colour, whatever
        ' TextAlignment says.
        fmt.Alignment = StringAlignment.Near
        fmt.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show

        ' Draw the text
        g.DrawString(page.Title, MyFont, fgBrush, rectTab, fmt)
        fgBrush.Dispose()
        fmt.Dispose()
    End Sub

    '================================================================================================================================
    ' Start resizing when the mouse goes down on the thumb
    Protected Overridable Function StartResizeOperation(ByVal e As MouseEventArgs) As Boolean
        If mvarSuperPages Is Nothing Then Return False
        If mvarSuperPages.Count <= 0 Then Return False
        mvarPointStart = Me.PointToScreen(New Point(e.X, e.Y))
        ' A resize only starts from inside the thumb and needs at least one page. The start point
        ' is kept for the deltas in ApplyBoundaryToPoint.
        If mvarPanelThumbRect.Contains(e.X, e.Y) Then
            mvarPointCurrent = mvarPointStart
            Return True
        Else
            Return False
        End If
    End Function

    Protected Overridable Sub EndResizeOperation(ByVal e As MouseEventArgs)
    End Sub

    '======================================================================================================================================
    ' Upadte resizeposition rect as required on the spot
    Protected Overridable Sub UpdateResizePosition(ByVal e As MouseEventArgs)
        Dim newPoint As Point = Me.PointToScreen(New Point(e.X, e.Y))
        ApplyBoundaryToPoint(newPoint)
        ' Layout and repaint happen only when the clamped point actually moved, not on every mouse
        ' move.
        If Not newPoint.Equals(mvarPointCurrent) Then
            mvarPointCurrent = newPoint
            Recalculate()
            Me.Invalidate()
        End If
    End Sub

    '===========================================================================================================================================
    ' Resize and set boundaries for the Resizable Panel so that it does not go beyond the sides.
    Protected Overridable Sub ApplyBoundaryToPoint(ByRef newCurrent As Point)
        Dim delta As New Point(newCurrent.X - mvarPointStart.X, newCurrent.Y - mvarPointStart.Y)
        Dim rect As Rectangle = Me.ClientRectangle
        ' The client rectangle is shifted by the vertical drag distance to test it against the limits.
        rect.Offset(0, delta.Y)
        Dim maxY As Integer = mvarPanelTabsRect.Y - mvarPanelThumbRect.Height
        ' All pages are taken to be as tall as the first one. Item(0) needs a non-empty
        ' collection.
        Dim pagesHeight As Integer = mvarSuperPages.Count * mvarSuperPages.Item(0).DrawBounds.Height
        Dim minY As Integer = maxY - pagesHeight
        ' The top limit is never above the bottom of the header.
        If minY < mvarPanelHeadRect.Bottom Then minY = mvarPanelHeadRect.Bottom
        If rect.Y < minY Then newCurrent.Y = newCurrent.Y + (minY - rect.Y)
        ' The bottom limit is applied after the top one, so it wins when both are broken.
        If rect.Bottom > maxY Then newCurrent.Y = newCurrent.Y - (rect.Bottom - maxY)
    End Sub

    ''' <summary>
    ''' The drawing routines act only on None. The mouse cases are accepted and do nothing.
    ''' </summary>
    Protected Enum ControlEvents As Integer
        None = 0
        OnClick = 1
        OnKeyDown = 2
        OnKeyPress = 3
        OnKeyUp = 4
        OnMouseDown = 5
        OnMouseEnter = 6
        OnMouseHover = 7
        OnMouseLeave = 8
        OnMouseMove = 9
        OnMouseUp = 10
    End Enum

    ''' <summary>
    ''' These values index mvarPosition directly, so their numbers must stay in step with that
    ''' table.
    ''' </summary>
    Protected Enum PositionIndex As Integer
        BorderTop = 0
        BorderLeft = 1
        BorderBottom = 2
        BorderRight = 3
        ImageGapTop = 4
        ImageGapLeft = 5
        ImageGapBottom = 6
        ImageGapRight = 7
        TextGapTop = 8
        TextGapLeft = 9
        TextGapBottom = 10
        TextGapRight = 11
        TextOffset = 12
        PagesGapTop = 13
        PagesGapLeft = 14
        PagesGapBottom = 15
        PagesGapRight = 16
        ButtonOffset = 17
    End Enum

End Class
End Namespace
