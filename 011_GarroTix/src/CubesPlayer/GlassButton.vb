' Draws a Button entirely itself. It paints a rounded face in the back colour, a white gloss over
' the upper half, a translucent glow layer while the pointer is over it, a darker outline and a
' faint inner outline, and then the image and centred text. Mouse enter and leave set the hot flag
' that OnPaint reads and ask for a repaint. The appearance setters call Invalidate, so a change
' shows on the next paint.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Namespace Global.CubesPlayer
    ''' <summary>
    ''' A push button drawn as a rounded, glossy face: the back colour with a lighter upper half,
    ''' an inner border line, and a glow colour while the mouse is over it.
    ''' </summary>
    Public Class GlassButton
        Inherits Button

        ''' <summary>
        ''' Corner radius in pixels. The setter clamps negatives to 0, and RoundedPath also caps the
        ''' arc size at the shorter side of the rectangle.
        ''' </summary>
        Private mvarCornerRadius As Integer = 4
        Private mvarInnerBorderColor As Color = Color.White
        Private mvarGlowColor As Color = Color.FromArgb(141, 189, 255)
        Private mvarHot As Boolean
        Private mvarToolTipText As String = ""
        Private ReadOnly mvarToolTip As New ToolTip()

        Public Sub New()
            MyBase.New()
            ' With UserPaint and double buffering, OnPaint does all the drawing of the face.
            ' ResizeRedraw repaints the whole control when its size changes.
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
            BackColor = Color.Black
            ForeColor = Color.White
        End Sub

        <Category("Appearance"), DefaultValue(4)> _
        Public Property CornerRadius() As Integer
            Get
                Return mvarCornerRadius
            End Get
            Set(ByVal Value As Integer)
                mvarCornerRadius = System.Math.Max(0, Value)
                Invalidate()
            End Set
        End Property

        <Category("Appearance")> _
        Public Property InnerBorderColor() As Color
            Get
                Return mvarInnerBorderColor
            End Get
            Set(ByVal Value As Color)
                mvarInnerBorderColor = Value
                Invalidate()
            End Set
        End Property

        <Category("Appearance")> _
        Public Property GlowColor() As Color
            Get
                Return mvarGlowColor
            End Get
            Set(ByVal Value As Color)
                mvarGlowColor = Value
                Invalidate()
            End Set
        End Property

        <Category("Appearance"), DefaultValue("")> _
        Public Property ToolTipText() As String
            Get
                Return mvarToolTipText
            End Get
            Set(ByVal Value As String)
                ' Nothing is stored as an empty string, so the getter and the tooltip never get
                ' Nothing.
                mvarToolTipText = If(Value, "")
                mvarToolTip.SetToolTip(Me, mvarToolTipText)
            End Set
        End Property

        Private Function RoundedPath(ByVal MyBounds As Rectangle) As GraphicsPath
            Dim path As New GraphicsPath()
            ' The diameter is twice the radius, but no more than the shorter side. For example,
            ' radius 4 on a 40x20 rectangle gives 8, and radius 15 on the same rectangle gives 20.
            ' At 1 or less the corners are dropped and a plain rectangle is used.
            Dim diameter As Integer = System.Math.Min(mvarCornerRadius * 2, System.Math.Min(MyBounds.Width, MyBounds.Height))
            If diameter <= 1 Then
                path.AddRectangle(MyBounds)
                Return path
            End If
            ' Quarter arcs run clockwise from the top-left (180), top-right (270), bottom-right
            ' (0) and bottom-left (90). CloseFigure joins them with the straight edges.
            path.AddArc(MyBounds.X, MyBounds.Y, diameter, diameter, 180, 90)
            path.AddArc(MyBounds.Right - diameter, MyBounds.Y, diameter, diameter, 270, 90)
            path.AddArc(MyBounds.Right - diameter, MyBounds.Bottom - diameter, diameter, diameter, 0, 90)
            path.AddArc(MyBounds.X, MyBounds.Bottom - diameter, diameter, diameter, 90, 90)
            path.CloseFigure()
            Return path
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            g.SmoothingMode = SmoothingMode.AntiAlias
            If Parent IsNot Nothing Then g.Clear(Parent.BackColor) Else g.Clear(SystemColors.Control)
            ' The rectangle is one pixel smaller than the control, so an outline on its right and
            ' bottom edges stays inside the client area. A control 3x3 pixels or smaller gets only
            ' the cleared background.
            Dim outer As New Rectangle(0, 0, Width - 1, Height - 1)
            If outer.Width <= 2 OrElse outer.Height <= 2 Then Exit Sub
            ' A disabled button gets a lighter face, and the border pen below darkens whichever
            ' face is used.
            Dim face As Color = If(Enabled, BackColor, ControlPaint.Light(BackColor))
            Using path As GraphicsPath = RoundedPath(outer)
                Using faceBrush As New SolidBrush(face)
                    g.FillPath(faceBrush, path)
                End Using
                Dim upper As New Rectangle(outer.X, outer.Y, outer.Width, outer.Height \ 2)
                ' The gloss fades from alpha 150 at the top to alpha 30 at the middle of the
                ' button.
                Using glossBrush As New LinearGradientBrush(New Rectangle(upper.X, upper.Y, upper.Width, upper.Height + 1), Color.FromArgb(150, Color.White), Color.FromArgb(30, Color.White), LinearGradientMode.Vertical)
                    ' Clipping to the rounded path keeps the square gloss and glow out of the
                    ' corners. The earlier clip is put back before the outline is drawn.
                    Dim oldClip As Region = g.Clip
                    g.SetClip(path, CombineMode.Intersect)
                    g.FillRectangle(glossBrush, upper)
                    If mvarHot Then
                        Using glowBrush As New SolidBrush(Color.FromArgb(90, mvarGlowColor))
                            g.FillRectangle(glowBrush, outer)
                        End Using
                    End If
                    g.Clip = oldClip
                End Using
                Using borderPen As New Pen(ControlPaint.Dark(face))
                    g.DrawPath(borderPen, path)
                End Using
            End Using
            ' The inner outline is one pixel in on each side and drawn at alpha 120, so it shows
            ' as a soft line just inside the dark border.
            Dim inner As Rectangle = Rectangle.Inflate(outer, -1, -1)
            Using innerPath As GraphicsPath = RoundedPath(inner)
                Using innerPen As New Pen(Color.FromArgb(120, mvarInnerBorderColor))
                    g.DrawPath(innerPen, innerPath)
                End Using
            End Using
            If Image IsNot Nothing Then
                ' The image sits 4 pixels from the left and is centred vertically. The text is
                ' centred on the whole face regardless of the image.
                Dim imageRect As New Rectangle(4, (Height - Image.Height) \ 2, Image.Width, Image.Height)
                g.DrawImage(Image, imageRect)
            End If
            TextRenderer.DrawText(g, Text, Font, outer, If(Enabled, ForeColor, SystemColors.GrayText), TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        End Sub

        ''' <summary>
        ''' Entering and leaving toggle the flag OnPaint uses for the glow and ask for a repaint.
        ''' The base call then raises the usual mouse event.
        ''' </summary>
        Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
            mvarHot = True
            Invalidate()
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            mvarHot = False
            Invalidate()
            MyBase.OnMouseLeave(e)
        End Sub

    End Class
End Namespace
