' Paints a user control's background as a filled shape inside DrawBounds, using a solid colour or
' a two-colour gradient. The shape can have rounded corners and a single-line, 3D or absent
' border. Property setters store the new value and hand the change to the overridable
' OnPropertyChanged, which does nothing here, so repainting after an appearance change is left to
' derived controls. DoPaint builds the outline with GetPath, which clamps the corner radius
' through adjustedCurve and insets for thick pens. DoPaint then fills that outline, strokes it or
' draws a 3D frame, and disposes the drawing objects it created.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D

Namespace Controls.ControlBase
Public Class SuperPanelTop
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Identifies which property changed when a setter calls OnPropertyChanged; the value is passed
    ''' as an Integer.
    ''' </summary>
    Public Enum PropertyEnum As Integer
        BackColor1
        BackColor2
        GradientMode
        BorderStyle
        BorderColor
        BorderWidth
        Curvature
        CurveMode
    End Enum

    Protected Const DEFAULT_DISPLAY_TEXT As String = "SuperPanel"
    Protected Const DEFAULT_DISPLAY_TEXT_LENGTH As Integer = 4096

    'My instance variables
    Protected mvarBackColour1 As Color
    Protected mvarBackColour2 As Color
    Protected mvarGradientMode As LinearGradientMode
    Protected mvarBorderStyle As System.Windows.Forms.BorderStyle
    Protected mvarBorderColour As Color
    Protected mvarBorderWidth As Integer
    Protected mvarCurvature As Integer
    Protected mvarCurveMode As CornerCurveMode
    ''' <summary>
    ''' The area that DoPaint fills and that GetPath and adjustedCurve measure; nothing in this
    ''' class sets it apart from the DrawBounds property.
    ''' </summary>
    Protected mvarDrawBounds As Rectangle
    Protected mvarImageBounds As Rectangle
    Protected mvarTextBounds As Rectangle
    Protected mvarImageList As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Drawing code reads Image first and falls back to mvarImageList at mvarImageIndex when Image
    ''' is Nothing.
    ''' </summary>
    Protected mvarImage As System.Drawing.Image
    Protected mvarImageIndex As Integer


    ''' <summary>
    ''' Double buffering with user painting avoids flicker; with AllPaintingInWmPaint off, the
    ''' background is erased in a separate step before painting.
    ''' </summary>
    Private Sub SetDefaultControlStyles()
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, False)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    <Category("SuperHeader")> _
    <Description("The primary background color used to display text and graphics in the control.")> _
    <DefaultValue(GetType(Color), "Window")> _
    Public Property BackColor1() As Color
        Get
            Return mvarBackColour1
        End Get
        Set(ByVal Value As Color)
            ' Every appearance setter follows this pattern: ignore an equal value, store the new
            ' one, then pass the boxed old value to OnPropertyChanged, which in this class does
            ' not repaint.
            If Not mvarBackColour1.Equals(Value) Then
                Dim OldValue As Object = mvarBackColour1
                mvarBackColour1 = Value
                OnPropertyChanged(PropertyEnum.BackColor1, OldValue)
            End If
        End Set
    End Property

    <Category("SuperHeader")> _
    <Description("The secondary background color used to paint the control.")> _
    <DefaultValue(GetType(Color), "Window")> _
    Public Property BackColor2() As Color
        Get
            Return mvarBackColour2
        End Get
        Set(ByVal Value As Color)
            If Not mvarBackColour2.Equals(Value) Then
                Dim OldValue As Object = mvarBackColour2
                mvarBackColour2 = Value
                OnPropertyChanged(PropertyEnum.BackColor2, OldValue)
            End If
        End Set
    End Property

    <Category("SuperHeader")> _
    <Description("The gradient direction used to paint the control.")> _
    <DefaultValue(GetType(LinearGradientMode), "None")> _
    Public Property GradientMode() As LinearGradientMode
        Get
            Return mvarGradientMode
        End Get
        Set(ByVal Value As LinearGradientMode)
            If mvarGradientMode <> Value Then
                Dim OldValue As Object = mvarGradientMode
                mvarGradientMode = Value
                OnPropertyChanged(PropertyEnum.GradientMode, OldValue)
            End If
        End Set
    End Property

    <Category("SuperHeader")> _
    <Description("The border style used to paint the control.")> _
    <DefaultValue(GetType(System.Windows.Forms.BorderStyle), "None")> _
    Public Property BorderStyle() As System.Windows.Forms.BorderStyle
        Get
            Return mvarBorderStyle
        End Get
        Set(ByVal Value As System.Windows.Forms.BorderStyle)
            If mvarBorderStyle <> Value Then
                Dim OldValue As Object = mvarBorderStyle
                mvarBorderStyle = Value
                OnPropertyChanged(PropertyEnum.BorderStyle, OldValue)
            End If
        End Set
    End Property

    <Category("SuperHeader")> _
    <Description("The border color used to paint the control.")> _
    <DefaultValue(GetType(Color), "WindowFrame")> _
    Public Property BorderColor() As Color
        Get
            Return mvarBorderColour
        End Get
        Set(ByVal Value As Color)
            If Not mvarBorderColour.Equals(Value) Then
                Dim OldValue As Object = mvarBorderColour
                mvarBorderColour = Value
                OnPropertyChanged(PropertyEnum.BorderColor, OldValue)
            End If
        End Set
    End Property

    <Category("SuperHeader")> _
    <Description("The width of the border used to paint the control.")> _
    <DefaultValue(GetType(Integer), "1")> _
    Public Property BorderWidth() As Integer
        Get
            Return mvarBorderWidth
        End Get
        Set(ByVal Value As Integer)
            If mvarBorderWidth <> Value Then
                Dim OldValue As Object = mvarBorderWidth
                mvarBorderWidth = Value
                OnPropertyChanged(PropertyEnum.BorderWidth, OldValue)
            End If
        End Set
    End Property

    <Category("Appearance")> _
    <Description("The radius of the curve used to paint the corners of the control.")> _
    <DefaultValue(GetType(Integer), "0")> _
    Public Property Curvature() As Integer
        Get
            Return mvarCurvature
        End Get
        Set(ByVal Value As Integer)
            If mvarCurvature <> Value Then
                Dim OldValue As Object = mvarCurvature
                mvarCurvature = Value
                OnPropertyChanged(PropertyEnum.Curvature, OldValue)
            End If
        End Set
    End Property

    <Category("Appearance")> _
    <Description("The style of the curves to be drawn on the control.")> _
    <DefaultValue(GetType(CornerCurveMode), "All")> _
    Public Property CurveMode() As CornerCurveMode
        Get
            Return mvarCurveMode
        End Get
        Set(ByVal Value As CornerCurveMode)
            If mvarCurveMode <> Value Then
                Dim OldValue As Object = mvarCurveMode
                mvarCurveMode = Value
                OnPropertyChanged(PropertyEnum.CurveMode, OldValue)
            End If
        End Set
    End Property

    <Category("SuperPanel")> _
    <Description("Imagelist")> _
    Public Overridable Property ImageList() As System.Windows.Forms.ImageList
        Get
            Return mvarImageList
        End Get
        Set(ByVal value As System.Windows.Forms.ImageList)
            ' Unlike the appearance properties, the image properties repaint directly and do not
            ' call OnPropertyChanged.
            If value IsNot mvarImageList Then
                Dim oldValue As Object = mvarImageList
                mvarImageList = value
                Invalidate()
            End If
        End Set
    End Property

    <Editor(GetType(SuperPanelIconEditor), GetType(UITypeEditor))> _
    <TypeConverter(GetType(ImageIndexConverter))> _
    <DefaultValue(GetType(Integer), "-1")> _
    Public Overridable Property ImageIndex() As Integer
        Get
            Return mvarImageIndex
        End Get
        Set(ByVal value As Integer)

            If mvarImageIndex <> value Then
                Dim oldValue As Integer = mvarImageIndex
                mvarImageIndex = value
                Invalidate()
            End If
        End Set
    End Property

    Public Property Image() As System.Drawing.Image
        Get
            Return mvarImage
        End Get
        Set(ByVal value As System.Drawing.Image)

            ' A non-Nothing image triggers a repaint; assigning Nothing only clears the field
            ' without calling Invalidate.
            If value IsNot Nothing Then
                mvarImage = value
                Invalidate()
            Else
                mvarImage = Nothing
            End If
        End Set
    End Property

    'Exposes the DrawBounds rectangle
    <Browsable(False)> _
    Public Property DrawBounds() As Rectangle
        Get
            Return mvarDrawBounds
        End Get
        Set(ByVal Value As Rectangle)
            ' Storing new bounds does not repaint.
            mvarDrawBounds = Value
        End Set
    End Property

    Private ReadOnly Property adjustedCurve() As Integer
        Get
            Dim c As Integer = 0
            ' With CornerCurveMode.None the radius is always 0, which makes GetPath use a plain
            ' rectangle.
            If mvarCurveMode <> CornerCurveMode.None Then
                ' Clamps the radius to half the width and then half the height so opposite arcs
                ' cannot overlap; for 100x30 bounds and Curvature 20, 20 is not above 50, but it
                ' is above 15, so the result is 15 (a 31-pixel height also gives 15 after flooring
                ' 15.5).
                If mvarCurvature > mvarDrawBounds.Width / 2 Then
                    c = GarroTix.Controls.ControlBase.SuperPanelTop.DoubleToInt(mvarDrawBounds.Width / 2)
                Else
                    c = mvarCurvature
                End If
                If c > mvarDrawBounds.Height / 2 Then
                    c = GarroTix.Controls.ControlBase.SuperPanelTop.DoubleToInt(mvarDrawBounds.Height / 2)
                End If
            End If
            Return c
        End Get
    End Property

    'A method that should be overridden within derived controls
    Protected Overridable Sub OnPropertyChanged(ByVal MyProperty As Integer, ByVal MyOldValue As Object)
        'Intentionally left blank
    End Sub

    'This method uses the technique of decimal to integer casting to round a
    'double value down to the nearest integer. Of course to the programmer, the
    'process of casting achieves truncation.
    Shared Function DoubleToInt(ByVal value As Double) As Integer
        Dim MyDecimal As Decimal
        ' Converts through the double's text form and parses it as a Decimal, so both steps use
        ' the current culture consistently.
        MyDecimal = Decimal.Parse(value.ToString(), System.Globalization.NumberStyles.Float)
        ' Floor rounds toward negative infinity, so 2.5 gives 2 but -2.5 gives -3; results beyond
        ' the Int32 range throw OverflowException.
        Return Decimal.ToInt32(Decimal.Floor(MyDecimal))
    End Function

    'Helper method that draws a standard three dimensional border
    Shared Sub DrawBorder3D(ByVal MyGraphics As Graphics, ByVal MyRectangle As Rectangle)
        ' Turns anti-aliasing off so the one-pixel lines stay crisp; this also changes the
        ' Graphics state left after DoPaint has set AntiAlias.
        MyGraphics.SmoothingMode = SmoothingMode.Default
        ' Right and Bottom are exclusive, so the -1 and -2 offsets keep the lines inside the
        ' rectangle. Dark lines on the top and left edges and light lines on the bottom and right
        ' edges give a sunken look.
        MyGraphics.DrawLine(SystemPens.ControlDark, MyRectangle.X, MyRectangle.Y, MyRectangle.Right - 1, MyRectangle.Y)
        MyGraphics.DrawLine(SystemPens.ControlDark, MyRectangle.X, MyRectangle.Y, MyRectangle.X, MyRectangle.Bottom - 1)
        MyGraphics.DrawLine(SystemPens.ControlDarkDark, MyRectangle.X + 1, MyRectangle.Y + 1, MyRectangle.Right - 1, MyRectangle.Y + 1)
        MyGraphics.DrawLine(SystemPens.ControlDarkDark, MyRectangle.X + 1, MyRectangle.Y + 1, MyRectangle.X + 1, MyRectangle.Bottom - 1)
        MyGraphics.DrawLine(SystemPens.ControlLight, MyRectangle.X + 1, MyRectangle.Bottom - 2, MyRectangle.Right - 2, MyRectangle.Bottom - 2)
        MyGraphics.DrawLine(SystemPens.ControlLight, MyRectangle.Right - 2, MyRectangle.Y + 1, MyRectangle.Right - 2, MyRectangle.Bottom - 2)
        MyGraphics.DrawLine(SystemPens.ControlLightLight, MyRectangle.X, MyRectangle.Bottom - 1, MyRectangle.Right - 1, MyRectangle.Bottom - 1)
        MyGraphics.DrawLine(SystemPens.ControlLightLight, MyRectangle.Right - 1, MyRectangle.Y, MyRectangle.Right - 1, MyRectangle.Bottom - 1)
    End Sub

    'This method uses the Graphics and ClipRegion parameters from the
    'OnPaint argument to draw the control. A Rectangle - DrawBounds is used
    'to that derived classes do not need to know about the size of the
    'border or, in the case of color gradients, the area to paint.

    Public Overridable Sub DoPaint(ByVal e As PaintEventArgs)
        'Helper method that draws the actual control surface and border
        'Setup the paint attributes on the graphics surface
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        Dim MyBrush As LinearGradientBrush
        Dim MyPen As Pen
        'Create a path around which to draw...
        Dim MyPath As GraphicsPath = GetPath()
        'Paint the background area...
        Dim tmpRect As Rectangle = mvarDrawBounds
        ' LinearGradientBrush rejects a rectangle with zero width or height, so an empty dimension
        ' is widened to 1 pixel.
        If mvarDrawBounds.Width = 0 Then
            tmpRect.Width += 1
        End If
        If mvarDrawBounds.Height = 0 Then
            tmpRect.Height += 1
        End If
        ' With no gradient mode both brush colours are BackColor1, giving a solid fill.
        If mvarGradientMode = LinearGradientMode.None Then
            MyBrush = New LinearGradientBrush(tmpRect, mvarBackColour1, mvarBackColour1, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
        Else
            MyBrush = New LinearGradientBrush(tmpRect, mvarBackColour1, mvarBackColour2, mvarGradientMode)
        End If
        e.Graphics.FillPath(MyBrush, MyPath)
        MyBrush.Dispose()
        'Paint the border area...
        Select Case mvarBorderStyle
            Case System.Windows.Forms.BorderStyle.FixedSingle
                ' The pen is centred on the path, which is why GetPath insets the outline for wide
                ' borders.
                MyPen = New Pen(mvarBorderColour, mvarBorderWidth)
                e.Graphics.DrawPath(MyPen, MyPath)
                MyPen.Dispose()
            Case System.Windows.Forms.BorderStyle.Fixed3D
                ' The 3D border ignores Curvature, and GetPath returns a plain rectangle in this
                ' case to match.
                DrawBorder3D(e.Graphics, mvarDrawBounds)
            Case System.Windows.Forms.BorderStyle.None
                'No action required
        End Select
        'Be sure to call Dispose method on the brush in order to
        'release any unmanaged resources.
        MyBrush.Dispose()
        MyPath.Dispose()
    End Sub

    'Helper function which returns a GraphicsPath for the control border
    Private Function GetPath() As GraphicsPath
        Dim MyReturn As New GraphicsPath()
        ' A 3D frame is always square-cornered, so no arcs are built for it.
        If mvarBorderStyle = System.Windows.Forms.BorderStyle.Fixed3D Then
            MyReturn.AddRectangle(mvarDrawBounds)
        Else
            Try
                Dim curve, inset, diameter, right, bottom As Integer
                Dim xRect As Rectangle = mvarDrawBounds
                'First, handle FixedSingle...
                'where uncurved edges require all four arcs
                Select Case mvarBorderStyle
                    Case System.Windows.Forms.BorderStyle.FixedSingle
                        'Avoids extra line spacing around inside of border
                        If mvarBorderWidth > 1 Then
                            ' Pulls the outline in by half the pen width so the stroke stays
                            ' inside the bounds; for a width of 5 the inset is 2, and a width of 1
                            ' leaves it at 0.
                            inset = GarroTix.Controls.ControlBase.SuperPanelTop.DoubleToInt(BorderWidth / 2)
                        End If
                        curve = adjustedCurve
                        'Next, handle None...
                        'all four arcs required because there is never a visible border
                    Case System.Windows.Forms.BorderStyle.Fixed3D
                        'Intentionally omitted
                    Case System.Windows.Forms.BorderStyle.None
                        curve = adjustedCurve
                End Select
                ' With no curve the outline is the bounds shrunk by the inset on each side;
                ' (0,0,100,30) with inset 2 becomes (2,2,96,26).
                If curve = 0 Then
                    MyReturn.AddRectangle(Rectangle.Inflate(xRect, -inset, -inset))
                Else
                    'This statement adds a set of four arcs
                    'one arc for each corner of the control,
                    'at specific angles for each corner, each
                    'representing a 90 degree quartile of the ellipse
                    '225-315 is top
                    '315-45 is right
                    '45-135 is bottom
                    '135-225 is left
                    right = xRect.Width - 1 - inset
                    ' Arc positions start at inset rather than at xRect.X or xRect.Y, so the
                    ' rounded outline is laid out as if DrawBounds began at the origin.
                    bottom = xRect.Height - 1 - inset
                    ' A corner whose flag is not set in CornerCurveMode gets a 1-pixel arc, which
                    ' makes that corner look square.
                    diameter = 1
                    If (mvarCurveMode And CornerCurveMode.TopRight) <> 0 Then
                        diameter = curve * 2
                    Else
                        diameter = 1
                    End If
                    ' Arcs are added clockwise from the top-right corner, and GraphicsPath joins
                    ' each arc to the next with a straight edge; for 100x30, inset 2 and curve 10,
                    ' right is 97 and this arc's box is (77,2,20,20).
                    MyReturn.AddArc(right - diameter, inset, diameter, diameter, 270, 90)
                    If (mvarCurveMode And CornerCurveMode.BottomRight) <> 0 Then
                        diameter = curve * 2
                    Else
                        diameter = 1
                    End If
                    MyReturn.AddArc(right - diameter, bottom - diameter, diameter, diameter, 0, 90)
                    If (mvarCurveMode And CornerCurveMode.BottomLeft) <> 0 Then
                        diameter = curve * 2
                    Else
                        diameter = 1
                    End If
                    MyReturn.AddArc(inset, bottom - diameter, diameter, diameter, 90, 90)
                    If (mvarCurveMode And CornerCurveMode.TopLeft) <> 0 Then
                        diameter = curve * 2
                    Else
                        diameter = 1
                    End If
                    MyReturn.AddArc(inset, inset, diameter, diameter, 180, 90)
                    ' Closing the figure adds the final top edge from the top-left arc back to the
                    ' top-right arc.
                    MyReturn.CloseFigure()
                End If
            Catch ex As Exception
                ' If building the arcs throws any exception, the outline falls back to the full
                ' DrawBounds rectangle.
                MyReturn.AddRectangle(mvarDrawBounds)
            End Try
        End If
        Return MyReturn
    End Function

End Class
End Namespace
