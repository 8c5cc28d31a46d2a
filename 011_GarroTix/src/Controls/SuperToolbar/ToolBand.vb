' Implements a dockable toolbar control that paints its own background, optional gradient, border
' and buttons, and turns mouse input into hover, pressed and click states. Nearly every property
' or button change ends in RecalculateLayout, which only raises the mvarRecalculate flag and
' invalidates; the next OnPaint calls Recalculate before drawing, so layout is refreshed lazily at
' paint time. Rectangles computed by CalculateButtonBounds are stored on each ToolButton and
' reused by DrawButtons, the hit tests in DoMouseMove and OnMouseDown, and InvalidateButton.
' SetBoundsCore pins the thickness across the docked edge to mvarRequiredHeight, and at design
' time a selection service decides which button is highlighted.
Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Collections
Imports System.Windows.Forms

Namespace Controls.SuperToolbar
    <Designer(GetType(ToolbandDesigner))> _
    <DefaultEvent("ButtonClick")> _
    Partial Public Class ToolBand

#Region " Public events "
        ' Delegate declaration
        Public Delegate Sub ButtonClickEventHandler(ByVal sender As Object, ByVal e As ToolButtonClickEventArgs)

        ' Event declaration
        Public Event ButtonClick As ButtonClickEventHandler
#End Region

        '**
        '* Appearance
        '**
#Region " Public properites "
        ''' <summary>
        ''' Accepts only sizes from 16 to 32 pixels on each side, inclusive, and throws
        ''' ArgumentException otherwise, checking height before width. The band's fixed thickness
        ''' becomes the button height plus 10, so 24 x 24 gives mvarRequiredHeight 34. That value
        ''' becomes Height when docked Top or Bottom and Width when docked Left or Right. The setter
        ''' does not call RecalculateLayout itself; a real size change reaches it through
        ''' OnSizeChanged.
        ''' </summary>
        <Category("ToolBand")> _
        Public Property ButtonSize() As System.Drawing.Size
            Get
                Return Me.mvarButtonSize
            End Get
            Set(ByVal Value As System.Drawing.Size)
                Dim Height As Integer
                Dim Width As Integer

                Height = Value.Height
                Width = Value.Width

                If Height < 16 Or Height > 32 Then
                    Throw New ArgumentException("Button height must be between 16 and 32.")
                End If
                If Width < 16 Or Width > 32 Then
                    Throw New ArgumentException("Button width must be between 16 and 32.")
                End If

                ' Must be stored before Height or Width is assigned below, because SetBoundsCore
                ' replaces the requested thickness with this field.
                Me.mvarRequiredHeight = Height + 10

                Me.mvarButtonSize.Height = Height
                Me.mvarButtonSize.Width = Width

                Select Case Me.Dock
                    Case DockStyle.Top, DockStyle.Bottom
                        Me.Height = Me.mvarRequiredHeight
                    Case DockStyle.Left, DockStyle.Right
                        Me.Width = Me.mvarRequiredHeight
                End Select
            End Set
        End Property

        ''' <summary>
        ''' A repaint is requested only when the value differs. Color.Equals also compares whether a
        ''' color is named, so a named color and the same ARGB value count as different.
        ''' </summary>
        <Category("ToolBand")> _
        Public Property GradientStartColor() As System.Drawing.Color
            Get
                Return Me.mvarGradientStartColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                If Not Me.mvarGradientStartColor.Equals(Value) Then
                    Me.mvarGradientStartColor = Value
                    Me.RecalculateLayout()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same change check and relayout as GradientStartColor; the two colors are the endpoints
        ''' of the brush built in OnPaint.
        ''' </summary>
        <Category("ToolBand")> _
        Public Property GradientEndColor() As System.Drawing.Color
            Get
                Return Me.mvarGradientEndColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                If Not Me.mvarGradientEndColor.Equals(Value) Then
                    Me.mvarGradientEndColor = Value
                    Me.RecalculateLayout()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Nothing is ignored rather than stored, so once a list is set it cannot be cleared here.
        ''' Image sizes outside 16 to 32 pixels throw ArgumentException and keep the current list.
        ''' OnInsertedButton copies the list onto buttons, so a list assigned here reaches buttons
        ''' inserted afterwards. The setter neither touches existing buttons nor requests a repaint.
        ''' </summary>
        <Category("ToolBand")> _
        Public Property ImageList() As ImageList
            Get
                Return Me.mvarImageList
            End Get
            Set(ByVal Value As ImageList)
                Dim Height As Integer
                Dim Width As Integer

                If Not (Value Is Nothing) Then
                    Height = Value.ImageSize.Height
                    Width = Value.ImageSize.Width

                    If Height < 16 Or Height > 32 Then
                        Throw New ArgumentException("image height must be between 16 and 32.")
                    End If
                    If Width < 16 Or Width > 32 Then
                        Throw New ArgumentException("image width must be between 16 and 32.")
                    End If

                    Me.mvarImageList = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only GradientStyleEnum.Horizontal makes OnPaint draw a gradient; None leaves just the
        ''' solid BackColor.
        ''' </summary>
        <Category("ToolBand")> _
        Public Property GradientStyle() As GradientStyleEnum
            Get
                Return Me.mvarGradientStyle
            End Get
            Set(ByVal Value As GradientStyleEnum)
                If Not (Me.mvarGradientStyle = Value) Then
                    Me.mvarGradientStyle = Value
                    Me.RecalculateLayout()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The enum's numeric value is passed as the angle argument of the LinearGradientBrush in
        ''' OnPaint, so it is read as degrees.
        ''' </summary>
        <Category("ToolBand")> _
        Public Property GradientAngle() As GradientAngleEnum
            Get
                Return Me.mvarGradientAngle
            End Get
            Set(ByVal Value As GradientAngleEnum)
                If Not (Me.mvarGradientAngle = Value) Then
                    Me.mvarGradientAngle = Value
                    Me.RecalculateLayout()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Like the other appearance properties, RecalculateLayout is called only when the value
        ''' actually changes.
        ''' </summary>
        <Category("ToolBand")> _
        Public Property BandStyle() As VisualStyleEnum
            Get
                Return Me.mvarBandStyle
            End Get
            Set(ByVal Value As VisualStyleEnum)
                If Not (Me.mvarBandStyle = Value) Then
                    Me.mvarBandStyle = Value
                    Me.RecalculateLayout()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Read-only, so the collection instance stays fixed. Content serialization makes the
        ''' designer write out the buttons inside it rather than assigning a new collection.
        ''' </summary>
        <Category("ToolBand"), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Buttons() As ToolBarButtonCollection
            Get
                Return Me.mvarButtons
            End Get
        End Property
#End Region

#Region " Windows.Forms -related overriden properties "
        Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
            Get
                Return MyBase.CreateParams
            End Get
        End Property

        ''' <summary>
        ''' Inherit makes the band take its IME mode from its parent.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultImeMode() As ImeMode
            Get
                Return ImeMode.Inherit
            End Get
        End Property

        ''' <summary>
        ''' Fill and None are silently ignored. A real change goes through DefineDock, which writes
        ''' MyBase.Dock directly. A relayout follows because button rectangles are laid out
        ''' differently for each edge.
        ''' </summary>
        Public Overrides Property Dock() As System.Windows.Forms.DockStyle
            Get
                Return MyBase.Dock
            End Get
            Set(ByVal Value As System.Windows.Forms.DockStyle)
                If Value = DockStyle.Fill Or Value = DockStyle.None Then
                    'dock Fill and None is not allowed anyway.
                Else
                    If Not (Me.Dock = Value) Then
                        Me.DefineDock(Value)
                        Me.RecalculateLayout()
                    End If
                End If
            End Set
        End Property

        <Category("Appearance")> _
        Public Overrides Property BackColor() As System.Drawing.Color
            Get
                Return MyBase.BackColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                ' Re-assigning the current color is skipped, so it does not force a relayout.
                If Not (Me.BackColor.Equals(Value)) Then
                    Me.DefineBackColor(Value)
                    Me.RecalculateLayout()
                End If
            End Set
        End Property

        <Category("Appearance")> _
        Public Overrides Property [Font]() As System.Drawing.Font
            Get
                Return MyBase.Font
            End Get
            Set(ByVal Value As System.Drawing.Font)
                ' A Nothing font is ignored, and the same Font instance is skipped by reference. A
                ' different instance with equal settings still goes through DefineFont, which also
                ' refreshes mvarTextHeight.
                If Not (Value Is Nothing) Then
                    If Not (Value Is Me.Font) Then
                        Me.DefineFont(Value)
                        Me.RecalculateLayout()
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Text color is kept in mvarTextActiveColor rather than the base ForeColor, which stays
        ''' untouched. DrawButtontext uses it for enabled buttons; disabled buttons use
        ''' mvarTextInactiveColor.
        ''' </summary>
        <Category("Appearance")> _
        Public Overrides Property ForeColor() As System.Drawing.Color
            Get
                Return Me.mvarTextActiveColor
            End Get
            Set(ByVal Value As System.Drawing.Color)
                If Not Me.mvarTextActiveColor.Equals(Value) Then
                    Me.mvarTextActiveColor = Value
                    Me.RecalculateLayout()
                End If
            End Set
        End Property
#End Region

#Region " Overriden methods "
        ''' <summary>
        ''' Painting is layered in a fixed order so later layers cover earlier ones: solid BackColor
        ''' over mvarClientBounds, then the optional gradient, then the border, then the buttons.
        ''' Layout is rebuilt here, not when properties change, so the first paint after any
        ''' RecalculateLayout call resolves it.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)

            ' Raised by RecalculateLayout and InvalidateButton; Recalculate runs before anything
            ' that reads button rectangles.
            If Me.mvarRecalculate Then
                Me.Recalculate()
            End If

            Dim backBrush As New System.Drawing.SolidBrush(Me.BackColor)
            If Not (backBrush Is Nothing) Then
                e.Graphics.FillRectangle(backBrush, Me.mvarClientBounds)
                backBrush.Dispose()
            End If

            'paint gradient regardless of appstyle
            Select Case Me.mvarGradientStyle
                Case GradientStyleEnum.Horizontal
                    ' The brush is sized to mvarClientBounds but fills the whole ClientRectangle.
                    ' The final False means the angle is not scaled to the rectangle's
                    ' proportions.
                    Dim gradientBrush As New System.Drawing.Drawing2D.LinearGradientBrush(Me.mvarClientBounds, Me.GradientStartColor, Me.GradientEndColor, Me.GradientAngle, False)
                    e.Graphics.FillRectangle(gradientBrush, Me.ClientRectangle)
                    gradientBrush.Dispose()

                Case GradientStyleEnum.None
                    'do nothing
            End Select

            'draw ide border
            If Me.mvarDrawIDEBorder Then
                ' One-pixel solid border in mvarDrawIDEBorderColor around the client bounds, drawn
                ' over the gradient.
                ControlPaint.DrawBorder(e.Graphics, Me.mvarClientBounds, Me.mvarDrawIDEBorderColor, ButtonBorderStyle.Solid)
            End If

            'draw button
            Me.DrawButtons(e.Graphics)
        End Sub

        ''' <summary>
        ''' Any resize, including the forced thickness from ButtonSize, marks the layout dirty so
        ''' button rectangles are rebuilt at the next paint.
        ''' </summary>
        Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
            MyBase.OnSizeChanged(e)
            Me.RecalculateLayout()
        End Sub

        ''' <summary>
        ''' A font change alters caption widths, so the layout is marked dirty.
        ''' </summary>
        Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
            MyBase.OnFontChanged(e)
            Me.RecalculateLayout()
        End Sub

        ''' <summary>
        ''' Whatever size is requested, the thickness across the docked edge becomes
        ''' mvarRequiredHeight. Docked Top, a request of 300 x 80 with a required height of 34
        ''' yields 300 x 34, and only that fixed dimension is passed as specified. For Fill or None
        ''' the base method is not called, so the request has no effect.
        ''' </summary>
        Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As System.Windows.Forms.BoundsSpecified)
            'keep required height
            Select Case Me.Dock
                Case DockStyle.Top, DockStyle.Bottom
                    MyBase.SetBoundsCore(x, y, width, Me.mvarRequiredHeight, BoundsSpecified.Height)
                Case DockStyle.Left, DockStyle.Right
                    MyBase.SetBoundsCore(x, y, Me.mvarRequiredHeight, height, BoundsSpecified.Width)
                Case DockStyle.Fill, DockStyle.None
                    'dock Fill and None is not allowed anyway.
            End Select
        End Sub
#End Region

#Region " Methods "
        ''' <summary>
        ''' UserPaint with AllPaintingInWmPaint routes all drawing through OnPaint. DoubleBuffer
        ''' keeps the frequent full invalidations from RecalculateLayout from flickering, and
        ''' ResizeRedraw repaints on every resize.
        ''' </summary>
        Public Sub New()
            'to the required initialization
            Me.InitializeComponent()
            Me.CreateButtonCollection()

            'the following line is REQUIRED - all subclasses of Control 
            'must include a call to the SetStyle method with ControlStyles.AllPaintinginWmPaint
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
        End Sub

        ''' <summary>
        ''' Style, dock and font are written through the field and the Define hooks, so the property
        ''' setters' change checks and extra relayouts are skipped. The dock is already Top when
        ''' Size is assigned, so SetBoundsCore keeps the width of 100 but replaces the height of 48
        ''' with mvarRequiredHeight.
        ''' </summary>
        Public Sub New(ByVal Style As VisualStyleEnum)
            Me.New()

            'identify style on the bar
            Me.mvarBandStyle = Style

            'set Windows.Forms -related properties to initial values
            Me.DefineDock(DockStyle.Top)
            ' DefineFont also records the font's line height in mvarTextHeight.
            Me.DefineFont(New Font("Microsoft Sans Serif", 8, FontStyle.Regular))

            'design-time default size
            Me.Size = New Size(100, 48)
        End Sub

        ''' <summary>
        ''' Only marks the layout dirty and invalidates the whole control. The work runs once in the
        ''' next OnPaint, so many changes in a row cost a single recalculation.
        ''' </summary>
        Protected Overridable Sub RecalculateLayout()
            Me.mvarRecalculate = True
            Me.Invalidate()
        End Sub

        ''' <summary>
        ''' Stores three rectangles on the button: ImageBounds, TextBounds and the overall Bounds
        ''' used for highlighting and hit testing. MyStart is the offset along the band.
        ''' MyButtonWidth is the image extent along the band (0 means no image), and
        ''' MyButtonTextWidth is the text extent (0 means no text). Docked Left or Right, the
        ''' rectangles are transposed, with MyButtonHeight across the band.
        ''' </summary>
        Protected Overridable Sub CalculateButtonBounds(ByVal MyStart As Integer, ByVal MyButtonWidth As Integer, ByVal MyButtonHeight As Integer, ByVal MyButtonTextWidth As Integer, ByVal MyButton As ToolButton)
            Dim buttonBounds As Rectangle

            ' Calculate bounds of the button
            Select Case Me.Dock
                Case DockStyle.Bottom, DockStyle.Top
                    ' A separator gets only a Bounds rectangle, and DrawButtons draws its line
                    ' along that rectangle's leading edge.
                    If MyButton.ButtonType = ToolButtonTypeEnum.Seperator Then
                        'draw seperator
                        buttonBounds = New Rectangle(MyStart, 5, MyButtonWidth, MyButtonHeight)

                        'region lies in Width
                        MyButton.ImageBounds = New Rectangle(0, 0, 0, 0)
                        MyButton.TextBounds = New Rectangle(0, 0, 0, 0)
                        MyButton.Bounds = buttonBounds
                    Else
                        If MyButtonWidth = 0 Then
                            MyButton.ImageBounds = New Rectangle(0, 0, 0, 0)
                        Else
                            buttonBounds = New Rectangle(MyStart, 5, MyButtonWidth, MyButtonHeight)
                            MyButton.ImageBounds = buttonBounds
                        End If

                        If MyButtonTextWidth = 0 Then
                            MyButton.TextBounds = New Rectangle(0, 0, 0, 0)
                        Else
                            ' Text starts 2 pixels after the image. With MyStart 10 and a 24 x 24
                            ' image, ImageBounds is (10, 5, 24, 24) and text starts at 10 + 24 + 2
                            ' = 36. Without an image ImageBounds is empty, so the next line resets
                            ' the start to MyStart.
                            Dim textStart As Integer = MyButton.ImageBounds.X + MyButton.ImageBounds.Width + 2
                            If MyButtonWidth = 0 Then textStart = MyStart
                            buttonBounds = New Rectangle(textStart, 5, MyButtonTextWidth, MyButtonHeight)
                            MyButton.TextBounds = buttonBounds
                        End If

                        'button rectangle
                        buttonBounds = New Rectangle((MyStart - 1), 3, MyButtonWidth + MyButtonTextWidth + 2, MyButtonHeight + 4)
                        ' The outer rectangle starts 1 pixel earlier and 2 pixels higher, and is 2
                        ' wider and 4 taller. With the numbers above and a text width of 50 it is
                        ' (9, 3, 76, 28); that rectangle is highlighted, hit-tested and
                        ' invalidated.
                        MyButton.Bounds = buttonBounds
                    End If

                Case DockStyle.Left
                    ' Docked Left, x and y swap roles compared with the Top case. Every rectangle
                    ' sits 5 pixels from the left edge, and MyStart runs down the band.
                    If MyButton.ButtonType = ToolButtonTypeEnum.Seperator Then
                        'draw seperator
                        buttonBounds = New Rectangle(5, MyStart, MyButtonHeight, MyButtonWidth)

                        'region lies in Width
                        MyButton.ImageBounds = New Rectangle(0, 0, 0, 0)
                        MyButton.TextBounds = New Rectangle(0, 0, 0, 0)
                        MyButton.Bounds = buttonBounds
                    Else
                        If MyButtonWidth = 0 Then
                            MyButton.ImageBounds = New Rectangle(0, 0, 0, 0)
                        Else
                            buttonBounds = New Rectangle(5, MyStart, MyButtonHeight, MyButtonWidth)
                            MyButton.ImageBounds = buttonBounds
                        End If

                        If MyButtonTextWidth = 0 Then
                            MyButton.TextBounds = New Rectangle(0, 0, 0, 0)
                        Else
                            'special case - textheight ~~ bar height
                            Dim BandButtonHeight As Integer = 0

                            If Me.mvarTextHeight < Me.mvarClientBounds.Height Then
                                BandButtonHeight = (Me.mvarClientBounds.Width / 2) - 10
                            Else
                                BandButtonHeight = 5
                            End If

                            ' The text follows the image down the band, offset by
                            ' ImageBounds.Width. In this orientation that width holds
                            ' MyButtonHeight, and it is 0 when there is no image.
                            buttonBounds = New Rectangle(5, MyStart + MyButton.ImageBounds.Width, MyButtonHeight, MyButtonTextWidth)

                            MyButton.TextBounds = buttonBounds
                        End If

                        'button rectangle
                        buttonBounds = New Rectangle(5, MyStart, MyButtonHeight, MyButtonWidth + MyButtonTextWidth)
                        ' Bounds spans image plus text along the band: MyStart 10, image 24, text
                        ' 50 and height 24 give (5, 10, 24, 74).
                        MyButton.Bounds = buttonBounds
                    End If

                Case DockStyle.Right
                    ' Docked Right, layout is the same as the Left case; only the drawing of
                    ' images and text is rotated.
                    If MyButton.ButtonType = ToolButtonTypeEnum.Seperator Then
                        'draw seperator
                        buttonBounds = New Rectangle(5, MyStart, MyButtonHeight, MyButtonWidth)

                        'region lies in Width
                        MyButton.ImageBounds = New Rectangle(0, 0, 0, 0)
                        MyButton.TextBounds = New Rectangle(0, 0, 0, 0)
                        MyButton.Bounds = buttonBounds
                    Else
                        If MyButtonWidth = 0 Then
                            MyButton.ImageBounds = New Rectangle(0, 0, 0, 0)
                        Else
                            buttonBounds = New Rectangle(5, MyStart, MyButtonHeight, MyButtonWidth)
                            MyButton.ImageBounds = buttonBounds
                        End If

                        If MyButtonTextWidth = 0 Then
                            MyButton.TextBounds = New Rectangle(0, 0, 0, 0)
                        Else
                            'special case - textheight ~~bar height
                            Dim BandButtonHeight As Integer = 0

                            If Me.mvarTextHeight < Me.mvarClientBounds.Height Then
                                BandButtonHeight = (Me.mvarClientBounds.Width / 2) - 10
                            Else
                                BandButtonHeight = 5
                            End If

                            buttonBounds = New Rectangle(5, MyStart + MyButton.ImageBounds.Width, MyButtonHeight, MyButtonTextWidth)
                            MyButton.TextBounds = buttonBounds
                        End If

                        'button rectangle
                        buttonBounds = New Rectangle(5, MyStart, MyButtonHeight, MyButtonWidth + MyButtonTextWidth)
                        MyButton.Bounds = buttonBounds
                    End If

            End Select
        End Sub

        ''' <summary>
        ''' Callers must check HasImage first, since an ImageIndex outside the list fails in the
        ''' Images indexer. The list image is copied into a new Bitmap, so it can be made
        ''' transparent and rotated without changing what the list holds. The copy is disposed after
        ''' drawing.
        ''' </summary>
        Protected Overridable Sub DrawButtonPicture(ByVal g As Graphics, ByVal MyButton As ToolButton)
            ' If the button requires a picture then draw it.
            Dim Bitmap As Bitmap

            Using listImage As Image = Me.mvarImageList.Images(MyButton.ImageIndex)
                Bitmap = New Bitmap(listImage)
            End Using
            If Not (Bitmap Is Nothing) Then
                Bitmap.MakeTransparent()
                ' Both side docks rotate the picture 90 degrees clockwise, matching the vertical
                ' text direction used in DrawButtontext.
                If Me.Dock = DockStyle.Left Then
                    Bitmap.RotateFlip(RotateFlipType.Rotate90FlipNone)
                End If
                If Me.Dock = DockStyle.Right Then
                    Bitmap.RotateFlip(RotateFlipType.Rotate90FlipNone)
                End If

                If MyButton.Enabled Then
                    g.DrawImage(Bitmap, MyButton.ImageBounds)
                Else
                    ' Disabled buttons are drawn by the ColorManager against the current BackColor
                    ' rather than drawing the bitmap directly.
                    Me.mvarColors.DrawImageDisabled(g, Bitmap, MyButton.ImageBounds, Me.BackColor)
                End If
                Bitmap.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Text color follows the enabled state. The caption is drawn into button.TextBounds
        ''' without wrapping, trimmed with an ellipsis when it does not fit, and centered
        ''' horizontally. With HotkeyPrefix.Show an ampersand in the caption is hidden and the
        ''' following character underlined.
        ''' </summary>
        Protected Overridable Sub DrawButtontext(ByVal g As Graphics, ByVal button As ToolButton)
            Dim TextColor As Color
            Dim ButtonFont As Font = Me.Font
            Dim format As StringFormat
            Dim Border As Rectangle

            If button.Enabled Then
                TextColor = Me.mvarTextActiveColor
            Else
                TextColor = Me.mvarTextInactiveColor
            End If
            Dim textBrush As SolidBrush = New SolidBrush(TextColor)

            ' Create a string format to centre both horizontally and vertically.
            format = New StringFormat
            format.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            format.Trimming = StringTrimming.EllipsisCharacter
            format.Alignment = StringAlignment.Center
            format.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show

            ' Get the bounds rectangle.
            Select Case Me.Dock
                Case DockStyle.Bottom, DockStyle.Top
                    ' Draw the text centered in the bottom.
                    g.DrawString(button.Caption, ButtonFont, textBrush, button.TextBounds, format)
                ' Side docks add DirectionVertical so the text runs down the band inside the
                ' transposed TextBounds from CalculateButtonBounds.
                Case DockStyle.Left
                    ' draw the text rotated 90 degrees.
                    format.FormatFlags = format.FormatFlags + StringFormatFlags.DirectionVertical
                    g.DrawString(button.Caption, ButtonFont, textBrush, button.TextBounds, format)
                Case DockStyle.Right
                    ' draw the text rotated 90 degrees.
                    format.FormatFlags = format.FormatFlags + StringFormatFlags.DirectionVertical
                    g.DrawString(button.Caption, ButtonFont, textBrush, button.TextBounds, format)
            End Select

            ' Draw a border around the button if checked.
            If button.ButtonStyle = ToolButtonStyleEnum.CheckedIconText Then
                'draw button border
                Border = button.Bounds

                ' Buttons styled CheckedIconText get a dark outline around their whole Bounds,
                ' drawn over any highlight painted earlier in DrawButtons.
                Dim myPen As New Pen(ControlPaint.DarkDark(SystemColors.Control))
                g.DrawRectangle(myPen, Border)

                myPen.Dispose()
            End If

            ' Brush and format are created on every call, so both are disposed before returning.
            textBrush.Dispose()
            format.Dispose()
        End Sub

        ''' <summary>
        ''' Draws each button in collection order, in up to four layers: highlight, image, separator
        ''' line, text. Highlight state comes from mvarHoverButton and mvarButtonPressed at run
        ''' time, from mvarHighlightedButton (the designer selection) at design time, and from each
        ''' button's own Pushed flag.
        ''' </summary>
        Protected Overridable Sub DrawButtons(ByVal g As Graphics)
            Dim btnHighlight As Boolean = False

            If mvarButtons Is Nothing Then Exit Sub
            If mvarButtons.Count <= 0 Then Exit Sub

            ' Look for highlighted button
            Dim button As ToolButton
            For Each button In mvarButtons
                ' Hover and click are not tracked at design time, so the designer's selected
                ' button is shown highlighted instead; at run time btnHighlight stays False.
                If Me.DesignMode Then
                    'designer-mode
                    If Me.mvarHighlightedButton Is button Then
                        btnHighlight = True
                    Else
                        btnHighlight = False
                    End If
                Else
                    'runtime-mode
                    btnHighlight = False
                End If

                ' And binds tighter than Or, so this reads as (hovered, enabled, and neither
                ' separator nor label) Or selected in the designer. A hovered button shows Pushed
                ' while the mouse is held down and Hot otherwise. A button that is not hovered but
                ' has Pushed set shows Checked.
                If Me.mvarHoverButton Is button And button.Enabled = True And Not button.ButtonType = ToolButtonTypeEnum.Seperator And Not button.ButtonType = ToolButtonTypeEnum.Label Or btnHighlight Then
                    ' Draw the button highlighted.
                    If Me.mvarButtonPressed Then
                        Me.mvarColors.DrawButtonHighlight(g, button.Bounds, False, ColorManager.HighlightMode.Pushed)
                    Else
                        Me.mvarColors.DrawButtonHighlight(g, button.Bounds, False, ColorManager.HighlightMode.Hot)
                    End If

                ElseIf button.Pushed Then
                    ' Draw the button pushed in.
                    Me.mvarColors.DrawButtonHighlight(g, button.Bounds, False, ColorManager.HighlightMode.Checked)
                End If

                ' Separators and labels never draw an image, even when their ImageIndex is valid.
                If Me.HasImage(button) And Not button.ButtonType = ToolButtonTypeEnum.Seperator And Not button.ButtonType = ToolButtonTypeEnum.Label Then
                    ' draw the image.
                    DrawButtonPicture(g, button)
                End If


                ' A separator is a single line along the leading edge of its Bounds in the
                ' inactive text color: vertical for Top and Bottom docks, horizontal for Left and
                ' Right.
                If button.ButtonType = ToolButtonTypeEnum.Seperator Then
                    Dim myPen As New Pen(Me.mvarTextInactiveColor)

                    ' draw seperator
                    Select Case Me.Dock
                        Case DockStyle.Bottom, DockStyle.Top
                            g.DrawLine(myPen, button.Bounds.Left, button.Bounds.Top, button.Bounds.Left, button.Bounds.Bottom)
                        Case DockStyle.Left
                            g.DrawLine(myPen, button.Bounds.Left, button.Bounds.Top, button.Bounds.Right, button.Bounds.Top)
                        Case DockStyle.Right
                            g.DrawLine(myPen, button.Bounds.Left, button.Bounds.Top, button.Bounds.Right, button.Bounds.Top)
                    End Select

                    myPen.Dispose()
                End If

                ' Draw text
                DrawButtontext(g, button)
            Next
        End Sub

        ''' <summary>
        ''' Returns 0 when the button is Nothing, the caption is empty, or the style is Icon or
        ''' Standard, so no text is laid out. Otherwise it returns 3 + 3 + measured width + 3
        ''' pixels. A caption measuring 40.6 gives 6 + 40.6 = 46.6, rounded to 47 when stored in the
        ''' Integer, so 50 is returned.
        ''' </summary>
        Protected Overridable Function GetButtonTextlength(ByVal MyGraphics As Graphics, ByVal MyButton As ToolButton) As Integer
            Dim MyLength As Integer
            Dim ButtonFont As Font
            Dim TextSize As SizeF

            If MyButton Is Nothing Then
                Return 0
            End If

            If MyButton.Caption.Length = 0 Then
                Return 0
            End If

            'Update size based on text length.
            If MyButton.ButtonStyle = ToolButtonStyleEnum.Icon Or MyButton.ButtonStyle = ToolButtonStyleEnum.Standard Then
                'icon only button
                Return 0
            End If

            'regular button with icon
            MyLength = 3
            ButtonFont = Me.Font
            TextSize = MyGraphics.MeasureString(MyButton.Caption, ButtonFont)

            MyLength = MyLength + 3
            MyLength = MyLength + TextSize.Width
            MyLength = MyLength + 3

            Return MyLength
        End Function

        ''' <summary>
        ''' The Define hooks write the base property directly and skip the overridden setters'
        ''' checks and relayout, so callers request a relayout themselves. Being Overridable,
        ''' derived classes can react to each change.
        ''' </summary>
        Protected Overridable Sub DefineDock(ByVal MyValue As System.Windows.Forms.DockStyle)
            MyBase.Dock = MyValue
        End Sub

        Protected Overridable Sub DefineBackColor(ByVal newColor As System.Drawing.Color)
            MyBase.BackColor = newColor
        End Sub

        ''' <summary>
        ''' mvarTextHeight holds the font's line height and is compared with the client height in
        ''' CalculateButtonBounds.
        ''' </summary>
        Protected Overridable Sub DefineFont(ByVal newFont As System.Drawing.Font)
            MyBase.Font = newFont
            Me.mvarTextHeight = newFont.Height
        End Sub

        ''' <summary>
        ''' Handles each inserted button's PropertyChanged event. Every listed property leads to the
        ''' same deferred relayout; any other property is ignored and causes no repaint. MyOldValue
        ''' is not needed because the layout is rebuilt from the current state.
        ''' </summary>
        Protected Overridable Sub OnButtonPropertyChanged(ByVal MyButton As ToolButton, ByVal MyProperty As ToolButtonPropertyEnum, ByVal MyOldValue As Object)
            Select Case MyProperty
                Case ToolButtonPropertyEnum.Size
                    Me.RecalculateLayout()
                Case ToolButtonPropertyEnum.Title
                    Me.RecalculateLayout()
                Case ToolButtonPropertyEnum.TextBounds
                    Me.RecalculateLayout()
                Case ToolButtonPropertyEnum.Style
                    Me.RecalculateLayout()
                Case ToolButtonPropertyEnum.Pushed
                    Me.RecalculateLayout()
                Case ToolButtonPropertyEnum.AllowAllUserUp
                    Me.RecalculateLayout()
                Case ToolButtonPropertyEnum.Value
                    Me.RecalculateLayout()
                Case ToolButtonPropertyEnum.ImageIndex
                    Me.RecalculateLayout()
            End Select
        End Sub

        ''' <summary>
        ''' Left empty; an overriding class can act just before the collection is cleared.
        ''' </summary>
        Protected Overridable Sub OnClearingButtons()
        End Sub

        Protected Overridable Sub OnClearedButtons()
            Me.RecalculateLayout()
        End Sub

        ''' <summary>
        ''' Left empty; an overriding class can act just before a button is inserted.
        ''' </summary>
        Protected Overridable Sub OnInsertingButton(ByVal MyIndex As Integer, ByVal MyButton As ToolButton)
        End Sub

        ''' <summary>
        ''' Gives the new button the band's image list, when one is set, and subscribes to its
        ''' PropertyChanged event. OnRemovingButton undoes both, and that pairing stops a removed
        ''' button from still forcing relayouts on this band. A Nothing button is ignored.
        ''' </summary>
        Protected Overridable Sub OnInsertedButton(ByVal MyIndex As Integer, ByVal MyButton As ToolButton)
            If MyButton Is Nothing Then Exit Sub

            If Not (Me.mvarImageList Is Nothing) Then
                MyButton.ImageList = Me.mvarImageList
            End If

            AddHandler MyButton.PropertyChanged, AddressOf OnButtonPropertyChanged

            'recalculate layout
            Me.RecalculateLayout()
        End Sub

        ''' <summary>
        ''' Detaches the handler added in OnInsertedButton. The button's image list is cleared only
        ''' when the band has one, mirroring the insertion side.
        ''' </summary>
        Protected Overridable Sub OnRemovingButton(ByVal MyIndex As Integer, ByVal MyButton As ToolButton)
            If MyButton Is Nothing Then Exit Sub

            If Not (Me.mvarImageList Is Nothing) Then
                MyButton.ImageList = Nothing
            End If

            RemoveHandler MyButton.PropertyChanged, AddressOf OnButtonPropertyChanged
        End Sub

        Protected Overridable Sub OnRemovedButton(ByVal MyIndex As Integer, ByVal MyButton As ToolButton)
            Me.RecalculateLayout()
        End Sub

        ''' <summary>
        ''' Design time only. Asks the designer's ISelectionService for the primary selection; if
        ''' that is one of this band's buttons it becomes mvarHighlightedButton, and any other
        ''' selection sets it to Nothing. A relayout is requested only when the highlighted button
        ''' actually changes, and DrawButtons then paints it highlighted.
        ''' </summary>
        Friend Sub OnSelectionChanged(ByVal e As EventArgs)
            Dim selectedButton As ToolButton = Nothing
            Dim mySelectionService As ISelectionService = CType(Me.GetService(GetType(System.ComponentModel.Design.ISelectionService)), ISelectionService)
            ' Find the item that was selected.
            Dim button As ToolButton
            For Each button In Buttons
                If mySelectionService.PrimarySelection Is button Then
                    selectedButton = button
                    Exit For
                End If
            Next

            If Not selectedButton Is mvarHighlightedButton Then
                mvarHighlightedButton = selectedButton
                RecalculateLayout()
            End If
        End Sub

        ''' <summary>
        ''' True only when an image list is set and ImageIndex lies from 0 to Images.Count - 1; with
        ''' 5 images, index 5 or -1 returns False. DrawButtons relies on this before calling
        ''' DrawButtonPicture.
        ''' </summary>
        Private Function HasImage(ByVal button As ToolButton) As Boolean
            If mvarImageList Is Nothing Then Return False
            If button.ImageIndex < 0 Then Return False
            If button.ImageIndex >= mvarImageList.Images.Count Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Repaints only the inside of one button, shrunk by 2 pixels on each side: Bounds (9, 3,
        ''' 76, 28) becomes (11, 5, 72, 24). It still sets mvarRecalculate, so that partial paint
        ''' also rebuilds the full layout.
        ''' </summary>
        Friend Sub InvalidateButton(ByVal Button As ToolButton)
            Dim buttonBounds As Rectangle
            buttonBounds = Button.Bounds
            buttonBounds.Inflate(-2, -2)

            Me.mvarRecalculate = True
            Me.Invalidate(buttonBounds)
        End Sub
#End Region

#Region " Mouse events override "
        ''' <summary>
        ''' Losing focus clears the hover state so no button stays drawn as hot.
        ''' </summary>
        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)

            If Not Me.mvarHoverButton Is Nothing Then
                Me.InvalidateButton(Me.mvarHoverButton)
                Me.mvarHoverButton = Nothing
            End If
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
        End Sub

        ''' <summary>
        ''' At design time a click selects the first button under the cursor through
        ''' ISelectionService. At run time it only marks a press if mvarHoverButton, set by mouse
        ''' moves, is already a button; the click itself is handled in OnMouseUp. The base call
        ''' comes last, so MouseDown handlers see the updated state.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If Me.DesignMode Then
                For Each button As ToolButton In Buttons
                    If button.Bounds.Contains(e.X, e.Y) Then
                        Dim selectionService As ISelectionService = CType(Me.GetService(GetType(System.ComponentModel.Design.ISelectionService)), ISelectionService)
                        Dim selection As ArrayList = New ArrayList()
                        selection.Add(button)

                        selectionService.SetSelectedComponents(selection)
                        Exit For
                    End If
                Next
            Else
                If Not (Me.mvarHoverButton Is Nothing) Then
                    Me.mvarButtonPressed = True
                    Me.InvalidateButton(Me.mvarHoverButton)
                End If
            End If

            MyBase.OnMouseDown(e)
        End Sub

        ''' <summary>
        ''' Run-time hover tracking; at design time it does nothing. The first button whose Bounds
        ''' contains the point becomes mvarHoverButton. Every move requests a full relayout whether
        ''' or not the hover changed. When no button is hit, the old hover button is invalidated
        ''' before being cleared.
        ''' </summary>
        Friend Sub DoMouseMove(ByVal e As MouseEventArgs)
            Dim found As Boolean
            Dim hoverbutton As ToolButton

            If Me.DesignMode Then
                If e.Button = MouseButtons.Left Then
                End If
            Else
                hoverbutton = Nothing
                found = False

                If Not (Me.mvarButtons Is Nothing) Then
                    If Me.mvarButtons.Count > 0 Then
                        For Each button As ToolButton In mvarButtons
                            If button.Bounds.Contains(e.X, e.Y) Then
                                hoverbutton = button : found = True : Exit For
                            End If
                        Next
                    End If
                End If

                If found Then
                    'found a button
                    Me.mvarHoverButton = hoverbutton
                    ' redraw the button
                    Me.RecalculateLayout()
                Else
                    If Not (Me.mvarHoverButton Is Nothing) Then
                        Me.InvalidateButton(Me.mvarHoverButton)
                    End If

                    Me.mvarHoverButton = Nothing
                    Me.RecalculateLayout()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Leaving the control clears the hover, so the last button does not stay highlighted; only
        ''' that button's inner area is invalidated.
        ''' </summary>
        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            MyBase.OnMouseLeave(e)
            If Not Me.mvarHoverButton Is Nothing Then
                InvalidateButton(mvarHoverButton)
                mvarHoverButton = Nothing
            End If
        End Sub

        ''' <summary>
        ''' DoMouseMove runs first so the tooltip below reflects the button now under the mouse. The
        ''' text is assigned only when it differs, so moving within one button does not reset it. An
        ''' empty string is used when no button is hovered or the hovered button has no tip.
        ''' </summary>
        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            DoMouseMove(e)
            Dim tip As String

            If Not (Me.mvarHoverButton Is Nothing) Then
                If Me.mvarHoverButton.ToolTip <> "" Then
                    tip = Me.mvarHoverButton.ToolTip
                Else
                    tip = ""
                End If
            Else
                tip = ""
            End If

            If tip <> mvarTooltip.ToolTipText Then
                ' Update the tooltip text.
                Me.mvarTooltip.ToolTipText = tip
            End If
        End Sub

        ''' <summary>
        ''' A click counts only when press and release both happen over a hovered button. The
        ''' pressed flag is cleared and the button repainted. For an enabled button and the left
        ''' mouse button, ButtonClick is raised and then any popup menu is shown. Releasing another
        ''' mouse button clears the press without raising the event.
        ''' </summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)

            If Me.DesignMode Then Return

            'runtime-mode
            If mvarButtonPressed Then
                If Not (Me.mvarHoverButton Is Nothing) Then

                    mvarButtonPressed = False
                    InvalidateButton(Me.mvarHoverButton)

                    If Me.mvarHoverButton.Enabled Then
                        Dim ButtonBounds As Rectangle = mvarHoverButton.Bounds
                        Dim x As Integer = ButtonBounds.X
                        ' The menu is anchored at the button's bottom-left corner: Bounds (9, 3,
                        ' 76, 28) gives client point (9, 31), which PointToScreen converts to
                        ' screen coordinates.
                        Dim y As Integer = ButtonBounds.Y + ButtonBounds.Height

                        If e.Button = Windows.Forms.MouseButtons.Left Then
                            RaiseEvent ButtonClick(Me, New ToolButtonClickEventArgs(mvarHoverButton))

                            ' Any exception from reaching or showing the popup menu is caught and
                            ' dropped, so the ButtonClick already raised is unaffected.
                            Try
                                ' Display the dropdown popmenu at the button's bottom left corner.
                                If mvarHoverButton.PopupMenu.Items.Count > 0 Then
                                    Dim location As New Point(x, y)
                                    InvalidateButton(mvarHoverButton)
                                    mvarHoverButton.PopupMenu.Show(PointToScreen(location))
                                End If
                            Catch ex As Exception
                            End Try
                        End If

                        'one shot is required
                        Exit Sub
                    End If
                End If

                'reset button flags
                mvarButtonPressed = False
                ' Reached only when the hover button is gone or disabled. Enabled buttons return
                ' earlier, with their repaint already queued by InvalidateButton.
                RecalculateLayout()
            End If
        End Sub
#End Region

#Region " Protected variables "
        Protected mvarBandStyle As VisualStyleEnum
        Protected mvarGradientStyle As GradientStyleEnum
        Protected mvarGradientAngle As GradientAngleEnum
        Protected mvarButtonSize As Size
        ''' <summary>
        ''' Fixed band thickness, the ButtonSize height plus 10; SetBoundsCore forces it across the
        ''' docked edge.
        ''' </summary>
        Protected mvarRequiredHeight As Integer
        ''' <summary>
        ''' Font line height, set by DefineFont.
        ''' </summary>
        Protected mvarTextHeight As Integer
        Protected mvarTextInactiveColor As Color
        Protected mvarTextActiveColor As Color
        Protected mvarGradientStartColor As Color
        Protected mvarGradientEndColor As Color
        Protected mvarDrawIDEBorderColor As Color
        ''' <summary>
        ''' Dirty flag set by RecalculateLayout and InvalidateButton and checked at the start of
        ''' OnPaint.
        ''' </summary>
        Protected mvarRecalculate As Boolean
        Protected mvarDrawIDEBorder As Boolean
        ''' <summary>
        ''' True from a run-time mouse down over a hovered button until the following mouse up.
        ''' </summary>
        Protected mvarButtonPressed As Boolean
        Protected mvarImageList As ImageList
        Protected mvarButtons As ToolBarButtonCollection

        Private mvarColors As ColorManager
        ''' <summary>
        ''' Run-time button under the mouse. DoMouseMove sets it; it is cleared on mouse leave, on
        ''' lost focus, or when no button is hit.
        ''' </summary>
        Protected mvarHoverButton As ToolButton
        ''' <summary>
        ''' Designer selection shown highlighted; only OnSelectionChanged assigns it.
        ''' </summary>
        Protected mvarHighlightedButton As ToolButton

        ' Store the bounding rectangles for the icon and text for each button.
        Protected mvarImageBounds As Rectangle
        Protected mvarTextBounds As Rectangle
        ''' <summary>
        ''' Area filled and bordered in OnPaint and compared with the text height in
        ''' CalculateButtonBounds.
        ''' </summary>
        Protected mvarClientBounds As Rectangle

        ''' <summary>
        ''' OnMouseMove sets its ToolTipText to the hovered button's tip.
        ''' </summary>
        Private mvarTooltip As GarroTix.Common.Tooltips
#End Region
    End Class
End Namespace
