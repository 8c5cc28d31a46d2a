' Provides an owner-drawn Windows Forms control base that paints its background as a solid or
' gradient fill inside a plain or rounded-corner outline, with an optional single-line or 3D
' border. Appearance properties keep their values in protected fields and report changes through
' OnPropertyChanged. Size, font, back colour and image changes instead call the overridable
' Recalculate hook and then Invalidate. On each paint, OnPaint runs DoPaint, which builds the
' outline with GetPath (clamping the corner radius through adjustedCurve), fills it and draws the
' border before the Paint event fires. A companion type editor lets the designer preview an
' ImageIndex value using the edited control's ImageList.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Microsoft.Win32
Imports GarroTix.Controls.ControlBase.SuperControl

Namespace Controls.ControlBase

    ''' <summary>
    ''' Derived controls extend this class through its overridable hooks: Recalculate for layout,
    ''' DoPaint and GetPath for drawing, and OnPropertyChanged for reacting to the appearance
    ''' setters.
    ''' </summary>
    Public Class SuperControl
        Inherits Control

        ''' <summary>
        ''' Identifies which appearance property changed; each setter passes it to OnPropertyChanged
        ''' along with the boxed old value, where it widens to Integer.
        ''' </summary>
        Public Enum PropertyEnum
            BackColor1
            BackColor2
            GradientMode
            BorderStyle
            BorderColor
            BorderWidth
            Curvature
            CurveMode
        End Enum


        Private mvarComponents As System.ComponentModel.IContainer = Nothing

        Protected mvarBackColour1 As Color = SystemColors.Control
        Protected mvarBackColour2 As Color = SystemColors.Control
        Protected mvarGradientMode As LinearGradientMode = LinearGradientMode.None
        Protected mvarBorderStyle As BorderStyle = BorderStyle.None
        Protected mvarBorderColour As Color = SystemColors.WindowFrame
        Protected mvarBorderWidth As Integer = 1
        ''' <summary>
        ''' Requested corner radius in pixels; adjustedCurve clamps it to the control's size before
        ''' drawing, and the default of 0 gives square corners.
        ''' </summary>
        Protected mvarCurvature As Integer = 0
        ''' <summary>
        ''' Treated as flags: GetPath tests it with And against each corner value to decide which
        ''' corners get the radius.
        ''' </summary>
        Protected mvarCurveMode As CornerCurveMode = CornerCurveMode.All
        Protected mvarImage As Image
        Protected mvarImageAlign As ContentAlignment
        Protected mvarTextAlign As ContentAlignment
        Protected mvarDrawBounds As Rectangle
        Protected mvarImageBounds As Rectangle
        Protected mvarTextBounds As Rectangle
        ''' <summary>
        ''' Set by the BackColor setter when the new colour equals SystemColors.Control;
        ''' OnSystemColorsChanged re-applies the default colour only while this is True.
        ''' </summary>
        Protected mvarDefaultColor As Boolean
        ''' <summary>
        ''' Set by the Font setter when the new font equals the menu font; OnPreferenceChanged
        ''' reloads the menu font only while this is True.
        ''' </summary>
        Protected mvarDefaultFont As Boolean
        Protected mvarImageList As ImageList
        ''' <summary>
        ''' -1 means no ImageList entry is chosen; HasImage treats any negative index as no image.
        ''' </summary>
        Protected mvarImageIndex As Integer
        Protected mvarTextHeight As Integer
        Protected mvarImageHeight As Integer
        Protected mvarImageWidth As Integer
        ''' <summary>
        ''' These four gaps pad the image against the text height; DefineFont fills the top and
        ''' bottom pair.
        ''' </summary>
        Protected mvarImageGapTopExtra As Integer
        Protected mvarImageGapBottomExtra As Integer
        Protected mvarImageGapLeftExtra As Integer
        Protected mvarImageGapRightExtra As Integer


        Protected mvarTextColor As Color
        Protected mvarTextInactiveColor As Color

        ''' <summary>
        ''' DefineBackColor runs last and replaces the Transparent colour set by
        ''' CustomInitialisation, so a new control starts with the system control colour. The
        ''' constructor sets neither default flag, so the control follows system colour and
        ''' preference changes only after the BackColor or Font setter has chosen the default value.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            InitializeComponent()
            mvarComponents = New System.ComponentModel.Container()
            mvarImage = Nothing
            mvarImageList = Nothing
            mvarImageIndex = -1
            mvarImageAlign = ContentAlignment.MiddleCenter
            mvarTextAlign = ContentAlignment.TopLeft

            mvarTextColor = Control.DefaultForeColor
            ' Inactive text uses the active colour at alpha 128 of 255, about half opacity. It is
            ' computed once here, so later changes to TextActiveColor do not update it.
            mvarTextInactiveColor = Color.FromArgb(128, mvarTextColor)

            SetDefaultControlStyles()
            CustomInitialisation()

            ' Add any initialization after the InitializeComponent() call
            Me.Text = "Control"
            DefineFont(SystemInformation.MenuFont)
            DefineBackColor(SystemColors.Control)
        End Sub

        Protected Overrides ReadOnly Property CreateParams() As CreateParams
            Get
                Return MyBase.CreateParams
            End Get
        End Property

        Protected Overrides ReadOnly Property DefaultImeMode() As ImeMode
            Get
                Return ImeMode.Inherit
            End Get
        End Property

        ''' <summary>
        ''' New instances and controls dropped in the designer start at 200 by 100 pixels.
        ''' </summary>
        Protected Overrides ReadOnly Property DefaultSize() As Size
            Get
                Return New Size(200, 100)
            End Get
        End Property

        ''' <summary>
        ''' Color.Equals also compares the colour's name, so only SystemColors.Control itself marks
        ''' the colour as default; a plain ARGB colour with the same channel values does not.
        ''' </summary>
        <Category("Appearance")> _
        Overrides Property BackColor() As Color
            Get
                Return MyBase.BackColor
            End Get
            Set(ByVal Value As Color)
                If Not BackColor.Equals(Value) Then
                    mvarDefaultColor = (Value.Equals(SystemColors.Control))

                    DefineBackColor(Value)
                    Recalculate()
                    Invalidate()
                End If
            End Set
        End Property

        <Category("Appearance")> _
        Overrides Property Font() As Font
            Get
                Return MyBase.Font
            End Get
            Set(ByVal Value As Font)
                ' A Nothing font is ignored and the current font stays in place.
                If (Value Is Nothing) Then
                    Return
                End If

                ' The check compares references, so a different Font object with the same
                ' description still goes through DefineFont and Recalculate.
                If Not (Value Is MyBase.Font) Then
                    If (Value.Equals(SystemInformation.MenuFont)) Then
                        mvarDefaultFont = True
                    Else
                        mvarDefaultFont = False
                    End If

                    DefineFont(Value)
                    Recalculate()
                    Invalidate()
                End If

            End Set
        End Property

        ''' <summary>
        ''' Changing either text colour only repaints; Recalculate is not called.
        ''' </summary>
        Public Property TextActiveColor() As Color
            Get
                Return mvarTextColor
            End Get
            Set(ByVal Value As Color)
                If Not mvarTextColor.Equals(Value) Then
                    mvarTextColor = Value
                    Invalidate()
                End If
            End Set
        End Property

        Public Property TextInActiveColor() As Color
            Get
                Return mvarTextInactiveColor
            End Get
            Set(ByVal Value As Color)
                If (Not mvarTextInactiveColor.Equals(Value)) Then
                    mvarTextInactiveColor = Value
                    Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' DoPaint fills the background first, then the base call raises the Paint event, so
        ''' anything the Paint handlers draw appears on top.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            DoPaint(e)
            MyBase.OnPaint(e)
        End Sub 'OnPaint() 

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Recalculate()
            Invalidate()
        End Sub 'OnResize() 

        ''' <summary>
        ''' Recalculates before the base raises SizeChanged, so handlers of that event see the
        ''' refreshed layout fields.
        ''' </summary>
        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            Recalculate()
            Invalidate()

            MyBase.OnSizeChanged(e)
        End Sub

        ''' <summary>
        ''' Only a control whose colour was last set to the system control colour follows a theme
        ''' change. DefaultBackColor is read again after the system colours have changed.
        ''' </summary>
        Protected Overrides Sub OnSystemColorsChanged(ByVal e As EventArgs)
            If mvarDefaultColor Then
                DefineBackColor(DefaultBackColor)
                Recalculate()
                Invalidate()
            End If

            MyBase.OnSystemColorsChanged(e)
        End Sub

        ''' <summary>
        ''' The base runs first, so FontChanged handlers run before the layout is recalculated.
        ''' </summary>
        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            Recalculate()
            Invalidate()
        End Sub

        ''' <summary>
        ''' Like the other appearance setters below, it skips unchanged values and hands the old
        ''' value to OnPropertyChanged. This class repaints there only in design mode, so at run
        ''' time the new value appears on the next paint unless an override repaints.
        ''' </summary>
        <Category("SuperControl"), Description("The primary background color used to display text and graphics in the control."), DefaultValue(GetType(Color), "Control")> _
        Public Overridable Property BackColor1() As Color
            Get
                Return mvarBackColour1
            End Get
            Set(ByVal Value As Color)
                If Not mvarBackColour1.Equals(Value) Then
                    Dim oldValue As Object = mvarBackColour1
                    mvarBackColour1 = Value
                    OnPropertyChanged(PropertyEnum.BackColor1, oldValue)
                End If
            End Set
        End Property

        <Category("SuperControl"), Description("The secondary background color used to paint the control."), DefaultValue(GetType(Color), "Control")> _
        Public Overridable Property BackColor2() As Color
            Get
                Return mvarBackColour2
            End Get
            Set(ByVal Value As Color)
                If Not mvarBackColour2.Equals(Value) Then
                    Dim oldValue As Object = mvarBackColour2
                    mvarBackColour2 = Value
                    OnPropertyChanged(PropertyEnum.BackColor2, oldValue)
                End If
            End Set
        End Property

        <Category("SuperControl"), Description("The gradient direction used to paint the control."), DefaultValue(GetType(LinearGradientMode), "None")> _
        Public Overridable Property GradientMode() As LinearGradientMode
            Get
                Return mvarGradientMode
            End Get
            Set(ByVal Value As LinearGradientMode)
                If Not mvarGradientMode = Value Then
                    Dim oldValue As Object = mvarGradientMode
                    mvarGradientMode = Value
                    OnPropertyChanged(PropertyEnum.GradientMode, oldValue)
                End If
            End Set
        End Property

        ''' <summary>
        ''' With Fixed3D, GetPath returns the plain client rectangle, so Curvature, CurveMode and
        ''' BorderWidth have no effect on that style.
        ''' </summary>
        <Category("SuperControl"), Description("The border style used to paint the control."), DefaultValue(GetType(BorderStyle), "None")> _
        Public Overridable Property BorderStyle() As BorderStyle
            Get
                Return mvarBorderStyle
            End Get
            Set(ByVal Value As BorderStyle)
                If Not mvarBorderStyle = Value Then
                    Dim oldValue As Object = mvarBorderStyle
                    mvarBorderStyle = Value
                    OnPropertyChanged(PropertyEnum.BorderStyle, oldValue)
                End If
            End Set
        End Property

        <Category("SuperControl"), Description("The border color used to paint the control."), DefaultValue(GetType(Color), "WindowFrame")> _
        Public Overridable Property BorderColor() As Color
            Get
                Return mvarBorderColour
            End Get
            Set(ByVal Value As Color)
                If Not mvarBorderColour.Equals(Value) Then
                    Dim oldValue As Object = mvarBorderColour
                    mvarBorderColour = Value
                    OnPropertyChanged(PropertyEnum.BorderColor, oldValue)
                End If
            End Set
        End Property

        ''' <summary>
        ''' This is the pen width for FixedSingle; when it is above 1, GetPath also insets the
        ''' outline by half of it.
        ''' </summary>
        <Category("SuperControl"), Description("The width of the border used to paint the control."), DefaultValue(GetType(Integer), "1")> _
         Public Overridable Property BorderWidth() As Integer
            Get
                Return mvarBorderWidth
            End Get
            Set(ByVal Value As Integer)
                If Not mvarBorderWidth = Value Then
                    Dim oldValue As Object = mvarBorderWidth
                    mvarBorderWidth = Value
                    OnPropertyChanged(PropertyEnum.BorderWidth, oldValue)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The value is not limited here; adjustedCurve clamps oversized radii at paint time.
        ''' </summary>
        <Category("Appearance"), Description("The radius of the curve used to paint the corners of the control."), DefaultValue(GetType(Integer), "0")> _
        Public Overridable Property Curvature() As Integer
            Get
                Return mvarCurvature
            End Get
            Set(ByVal Value As Integer)
                If Not mvarCurvature = Value Then
                    Dim oldValue As Object = mvarCurvature
                    mvarCurvature = Value
                    OnPropertyChanged(PropertyEnum.Curvature, oldValue)
                End If
            End Set
        End Property

        <Category("Appearance"), Description("The style of the curves to be drawn on the control."), DefaultValue(GetType(CornerCurveMode), "All")> _
         Public Overridable Property CurveMode() As CornerCurveMode
            Get
                Return mvarCurveMode
            End Get
            Set(ByVal Value As CornerCurveMode)
                If Not mvarCurveMode = Value Then
                    Dim oldValue As Object = mvarCurveMode
                    mvarCurveMode = Value
                    OnPropertyChanged(PropertyEnum.CurveMode, oldValue)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Unlike the appearance setters, it always recalculates and repaints, even when the same
        ''' image is assigned again.
        ''' </summary>
        <Category("SuperControl"), Description("The image to be placed on the control.")> _
        Public Overridable Property Image() As Image
            Get
                Return mvarImage
            End Get
            Set(ByVal Value As Image)
                If (Not (Value) Is Nothing) Then
                Else
                End If
                mvarImage = Value
                Recalculate()
                Invalidate()
            End Set
        End Property

        <Category("SuperControl"), Description("Imagelist")> _
        Public Overridable Property ImageList() As ImageList
            Get
                Return mvarImageList
            End Get
            Set(ByVal Value As ImageList)
                ' A Nothing value is ignored, so this setter cannot clear a list once it is
                ' assigned.
                If Not (Value Is Nothing) Then
                    mvarImageList = Value
                    Recalculate()
                    Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' The designer edits this value with SuperControlIconEditor, which previews the matching
        ''' entry of ImageList.
        ''' </summary>
        <Category("SuperControl"), Editor(GetType(SuperControlIconEditor), GetType(System.Drawing.Design.UITypeEditor)), DefaultValue(GetType(Integer), "-1"), TypeConverter(GetType(ImageIndexConverter))> _
        Public Overridable Property ImageIndex() As Integer
            Get
                Return mvarImageIndex
            End Get
            Set(ByVal Value As Integer)
                If Not mvarImageIndex = Value Then
                    mvarImageIndex = Value
                    Recalculate()
                    Invalidate()
                End If
            End Set
        End Property

        <Category("SuperControl"), Description("The image alignment on the control.")> _
        Public Overridable Property ImageAlign() As ContentAlignment
            Get
                Return mvarImageAlign
            End Get
            Set(ByVal Value As ContentAlignment)
                If Not mvarImageAlign = Value Then
                    mvarImageAlign = Value

                    'DO NOT NEED TO RECALCULATE
                    Invalidate()
                End If
            End Set
        End Property

        <Category("SuperControl"), Description("The text alignment on the control.")> _
         Public Overridable Property TextAlign() As ContentAlignment
            Get
                Return mvarTextAlign
            End Get
            Set(ByVal Value As ContentAlignment)
                If (Not mvarTextAlign = Value) Then
                    mvarTextAlign = Value

                    'DO NOT NEED TO RECALCULATE
                    Invalidate()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the radius actually drawn: 0 when CurveMode is None, otherwise Curvature capped
        ''' at half the width and half the height. Example: width 50, height 30, curvature 40 gives
        ''' 25 after the width check and 15 after the height check.
        ''' </summary>
        Public Overridable ReadOnly Property adjustedCurve() As Integer
            Get
                Dim localCurve As Integer = 0

                If mvarCurveMode <> CornerCurveMode.None Then
                    ' Width / 2 is floating-point division, so an odd width such as 51 compares
                    ' against 25.5, and DoubleToInt floors that to 25.
                    If mvarCurvature > ClientRectangle.Width / 2 Then
                        localCurve = DoubleToInt(ClientRectangle.Width / 2)
                    Else
                        localCurve = mvarCurvature
                    End If

                    If localCurve > ClientRectangle.Height / 2 Then
                        localCurve = DoubleToInt(ClientRectangle.Height / 2)
                    End If
                End If

                Return localCurve
            End Get
        End Property

#Region "HELPER ROUTINES"


        ''' <summary>
        ''' Applies the font to the base without touching the default-font flag, then records the
        ''' text height and splits any extra height between the top and bottom image gaps.
        ''' </summary>
        Protected Overridable Sub DefineFont(ByVal MyFont As Font)
            MyBase.Font = MyFont

            mvarTextHeight = MyFont.Height

            If mvarImageHeight >= mvarTextHeight Then
                mvarImageGapTopExtra = 0
                mvarImageGapBottomExtra = 0
            Else
                Dim overlap As Integer = mvarTextHeight - mvarImageHeight

                ' CInt rounds halves to even: an overlap of 15 gives 8 on top and 7 below, and an
                ' overlap of 5 gives 2 on top and 3 below. With the image height still at 0, the
                ' whole text height becomes padding.
                mvarImageGapTopExtra = CInt(overlap / 2)
                mvarImageGapBottomExtra = overlap - mvarImageGapTopExtra
            End If
        End Sub

        ''' <summary>
        ''' Writes straight to the base property and bypasses the overridden BackColor setter, so
        ''' the default-colour flag, Recalculate and Invalidate are left to the caller.
        ''' </summary>
        Protected Overridable Sub DefineBackColor(ByVal MyNewColor As Color)
            MyBase.BackColor = MyNewColor
        End Sub

        ''' <summary>
        ''' Empty in this class; it is the layout hook that callers run before Invalidate after
        ''' size, font, back colour or image data change. The alignment setters skip it.
        ''' </summary>
        Protected Overridable Sub Recalculate()

        End Sub

        ''' <summary>
        ''' Double buffering with all painting in WM_PAINT avoids flicker from a separate background
        ''' erase. UserPaint sends drawing to OnPaint, ResizeRedraw repaints the whole control on
        ''' resize, and SupportsTransparentBackColor allows the Transparent colour set in
        ''' CustomInitialisation.
        ''' </summary>
        Protected Overridable Sub SetDefaultControlStyles()
            SetStyle(ControlStyles.DoubleBuffer, True)
            SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            SetStyle(ControlStyles.ResizeRedraw, True)
            SetStyle(ControlStyles.UserPaint, True)
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        ''' <summary>
        ''' BorderStyle is assigned through its property setter; because the field already holds
        ''' None, no change is reported.
        ''' </summary>
        Protected Overridable Sub CustomInitialisation()
            SuspendLayout()
            MyBase.BackColor = Color.Transparent
            BorderStyle = BorderStyle.None
            ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' Formats the Double as text, parses it back as a Decimal, floors it and converts to
        ''' Integer. Example: 25.5 becomes 25, and -2.5 becomes -3, because Floor rounds down rather
        ''' than toward zero. Results outside the Int32 range make Decimal.ToInt32 throw
        ''' OverflowException.
        ''' </summary>
        Protected Overridable Function DoubleToInt(ByVal value As Double) As Integer
            Return Decimal.ToInt32(Decimal.Floor(Decimal.Parse(value.ToString, System.Globalization.NumberStyles.Float)))
        End Function

        ''' <summary>
        ''' Draws a sunken bevel from one-pixel lines. ControlDark and then ControlDarkDark run
        ''' along the top and left, and ControlLight and then ControlLightLight run along the bottom
        ''' and right, with the inner pair one pixel in. Width and Height serve as far coordinates,
        ''' which only lines up when the rectangle starts at 0,0, as ClientRectangle does.
        ''' </summary>
        Protected Overridable Sub DrawBorder3D(ByVal MyGraphics As Graphics, ByVal MyRectangle As Rectangle)
            ' Turns off anti-aliasing so the lines stay crisp; the mode is not restored, so later
            ' drawing on the same Graphics also uses Default.
            MyGraphics.SmoothingMode = SmoothingMode.Default

            MyGraphics.DrawLine(SystemPens.ControlDark, MyRectangle.X, MyRectangle.Y, MyRectangle.Width - 1, MyRectangle.Y)
            MyGraphics.DrawLine(SystemPens.ControlDark, MyRectangle.X, MyRectangle.Y, MyRectangle.X, MyRectangle.Height - 1)

            MyGraphics.DrawLine(SystemPens.ControlDarkDark, MyRectangle.X + 1, MyRectangle.Y + 1, MyRectangle.Width - 1, MyRectangle.Y + 1)
            MyGraphics.DrawLine(SystemPens.ControlDarkDark, MyRectangle.X + 1, MyRectangle.Y + 1, MyRectangle.X + 1, MyRectangle.Height - 1)

            MyGraphics.DrawLine(SystemPens.ControlLight, MyRectangle.X + 1, MyRectangle.Height - 2, MyRectangle.Width - 2, MyRectangle.Height - 2)
            MyGraphics.DrawLine(SystemPens.ControlLight, MyRectangle.Width - 2, MyRectangle.Y + 1, MyRectangle.Width - 2, MyRectangle.Height - 2)

            MyGraphics.DrawLine(SystemPens.ControlLightLight, MyRectangle.X, MyRectangle.Height - 1, MyRectangle.Width - 1, MyRectangle.Height - 1)
            MyGraphics.DrawLine(SystemPens.ControlLightLight, MyRectangle.Width - 1, MyRectangle.Y, MyRectangle.Width - 1, MyRectangle.Height - 1)
        End Sub

        ''' <summary>
        ''' Fills the outline from GetPath with a linear gradient brush spanning the client area,
        ''' then draws the border that matches BorderStyle.
        ''' </summary>
        Protected Overridable Sub DoPaint(ByVal e As PaintEventArgs)
            Dim localBrush As LinearGradientBrush
            Dim localPath As GraphicsPath
            Dim localPen As Pen
            Dim localBounds As Rectangle

            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            localPath = GetPath()
            localBounds = ClientRectangle

            ' The LinearGradientBrush constructor throws on a zero-sized rectangle, so an empty
            ' dimension is widened to 1 pixel for the brush only; the path keeps the real client
            ' area.
            If ClientRectangle.Width = 0 Then
                localBounds.Width += 1
            End If

            If ClientRectangle.Height = 0 Then
                localBounds.Height += 1
            End If

            ' With no gradient, both stops are BackColour1, which gives a solid fill through the
            ' same brush type.
            If mvarGradientMode = LinearGradientMode.None Then
                localBrush = New LinearGradientBrush(localBounds, mvarBackColour1, mvarBackColour1, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            Else
                localBrush = New LinearGradientBrush(localBounds, mvarBackColour1, mvarBackColour2, mvarGradientMode)
            End If

            e.Graphics.FillPath(localBrush, localPath)
            localBrush.Dispose()
            Select Case mvarBorderStyle
                Case BorderStyle.FixedSingle
                    ' The pen follows the same path as the fill, so a FixedSingle border traces
                    ' any rounded corners.
                    localPen = New Pen(mvarBorderColour, mvarBorderWidth)
                    e.Graphics.DrawPath(localPen, localPath)
                    localPen.Dispose()
                ' The bevel is drawn on the client rectangle, which matches the rectangular path
                ' GetPath returns for this style.
                Case BorderStyle.Fixed3D : DrawBorder3D(e.Graphics, ClientRectangle)
                Case BorderStyle.None
            End Select
            localBrush.Dispose()
            localPath.Dispose()
        End Sub

        ''' <summary>
        ''' Builds the outline used for both the fill and the FixedSingle border: a plain rectangle
        ''' for Fixed3D, otherwise a rectangle or a rounded figure sized by adjustedCurve.
        ''' </summary>
        Protected Overridable Function GetPath() As GraphicsPath
            Dim localPath As New GraphicsPath

            If mvarBorderStyle = Windows.Forms.BorderStyle.Fixed3D Then
                localPath.AddRectangle(ClientRectangle)
            Else
                Try
                    If True Then
                        Dim localCurve As Integer = 0
                        Dim localBounds As Rectangle = ClientRectangle
                        Dim localOffset As Integer = 0

                        Select Case mvarBorderStyle
                            Case BorderStyle.FixedSingle
                                If mvarBorderWidth > 1 Then
                                    ' Half the pen width, floored: a width of 5 gives an inset of
                                    ' 2. The outline moves inward so a pen centred on it keeps
                                    ' most of its stroke inside the control. BorderStyle None uses
                                    ' no inset.
                                    localOffset = DoubleToInt(BorderWidth / 2)
                                End If

                                localCurve = adjustedCurve
                            Case BorderStyle.Fixed3D
                            Case BorderStyle.None
                                localCurve = adjustedCurve
                        End Select

                        ' With no curve, the rectangle shrinks by the inset on every side.
                        If localCurve = 0 Then
                            localPath.AddRectangle(Rectangle.Inflate(localBounds, 0 - localOffset, 0 - localOffset))
                        Else
                            ' The right and bottom edges are the last pixel column and row (Width
                            ' - 1, Height - 1), moved in by the inset.
                            Dim rightEdge As Integer = localBounds.Width - 1 - localOffset
                            Dim bottomEdge As Integer = localBounds.Height - 1 - localOffset
                            Dim localArc As Integer = 1

                            ' AddArc takes a bounding square, so the arc size is twice the radius.
                            ' A corner left out of CurveMode gets a 1-pixel arc, which draws as a
                            ' square corner while the figure still has four arcs.
                            If CBool(mvarCurveMode And CornerCurveMode.TopRight) Then
                                localArc = localCurve * 2
                            Else
                                localArc = 1
                            End If

                            ' Arcs run clockwise from the top-right corner (starting at 270
                            ' degrees) round to the top-left. Consecutive arcs are joined by
                            ' straight edges, and CloseFigure joins the last arc to the first.
                            ' Example: a 100 by 40 client, FixedSingle width 3, curvature 10 and
                            ' all corners give an inset of 1, a right edge of 98, a bottom edge of
                            ' 38 and an arc of 20, so the first arc sits in the square at (78, 1)
                            ' with side 20.
                            localPath.AddArc(rightEdge - localArc, localOffset, localArc, localArc, 270, 90)

                            If CBool(mvarCurveMode And CornerCurveMode.BottomRight) Then
                                localArc = localCurve * 2
                            Else
                                localArc = 1
                            End If

                            localPath.AddArc(rightEdge - localArc, bottomEdge - localArc, localArc, localArc, 0, 90)

                            If CBool(mvarCurveMode And CornerCurveMode.BottomLeft) Then
                                localArc = localCurve * 2
                            Else
                                localArc = 1
                            End If

                            localPath.AddArc(localOffset, bottomEdge - localArc, localArc, localArc, 90, 90)

                            If CBool(mvarCurveMode And CornerCurveMode.TopLeft) Then
                                localArc = localCurve * 2
                            Else
                                localArc = 1
                            End If

                            localPath.AddArc(localOffset, localOffset, localArc, localArc, 180, 90)
                            localPath.CloseFigure()
                        End If
                    End If
                Catch localException As Exception
                    ' If any step of building the outline throws, the full client rectangle is
                    ' added instead.
                    localPath.AddRectangle(ClientRectangle)
                End Try
            End If

            Return localPath
        End Function

        ''' <summary>
        ''' Has the signature of a user-preference-changed handler. It reloads the menu font only
        ''' while the default-font flag is set, so a control given any other font keeps that font.
        ''' </summary>
        Protected Overridable Sub OnPreferenceChanged(ByVal sender As Object, ByVal e As UserPreferenceChangedEventArgs)
            If mvarDefaultFont Then
                DefineFont(SystemInformation.MenuFont)
                Recalculate()
                Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' True when Image is set, or when an ImageList is set and ImageIndex is 0 or more. The
        ''' index is not checked against the number of images in the list.
        ''' </summary>
        Protected Overridable Function HasImage() As Boolean
            If Image Is Nothing Then
                If ImageList Is Nothing Then
                    Return False
                Else
                    If (ImageIndex > -1) Then
                        If (ImageIndex >= 0) Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            Else
                Return True
            End If
        End Function

#End Region

        ''' <summary>
        ''' Receives the PropertyEnum value as an Integer and the boxed old value. This version
        ''' ignores both and repaints only in design mode, so overrides decide what happens at run
        ''' time.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal MyProperty As Integer, ByVal MyOldValue As Object)
            If Me.DesignMode Then
                Invalidate()
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Previews ImageIndex values in the property grid by drawing the matching ImageList image
    ''' through the standard Image editor.
    ''' </summary>
    Friend Class SuperControlIconEditor
        Inherits System.Drawing.Design.UITypeEditor
        Private imageEditor As System.Drawing.Design.UITypeEditor

        ''' <summary>
        ''' Captured by GetEditStyle, so PaintValue draws nothing until GetEditStyle has run for a
        ''' control with a non-empty list.
        ''' </summary>
        Private il As ImageList

        Sub New()
            'I will just borrow the UITypeEditor from System.Drawing.Image, and use it to edit the icon.
            imageEditor = TypeDescriptor.GetEditor(GetType(Image), GetType(System.Drawing.Design.UITypeEditor))
        End Sub


        Public Overrides Function GetPaintValueSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return imageEditor.GetPaintValueSupported(context)
        End Function

        ''' <summary>
        ''' Paints only when the value is an Integer from 0 to Count - 1, handing the matching list
        ''' image to the Image editor in place of the index.
        ''' </summary>
        Public Overrides Sub PaintValue(ByVal e As System.Drawing.Design.PaintValueEventArgs)
            If il Is Nothing Then
                Return
            End If
            If il.Images.Count = 0 Then
                Return
            End If

            Dim i As Integer
            If Not (imageEditor Is Nothing) And TypeOf (e.Value) Is Integer Then
                i = e.Value
                If (i >= 0) And (i <= il.Images.Count - 1) Then
                    imageEditor.PaintValue(New System.Drawing.Design.PaintValueEventArgs(e.Context, CType(il.Images(i), Object), e.Graphics, e.Bounds))
                End If
            End If
        End Sub

        Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
            ' The edited instance must be a SuperControl, otherwise the cast throws; its current
            ' ImageList is stored for later PaintValue calls before the Image editor's edit style
            ' is returned.
            il = CType(context.Instance, GarroTix.Controls.ControlBase.SuperControl).ImageList
            Return imageEditor.GetEditStyle(context)
        End Function
    End Class
End Namespace
