' Draws a caption bar: a caption string and an optional image laid out by alignment and text–image
' relation, plus two layered gold gradient backgrounds built from RibbonGradientColors palettes.
' Every appearance property stores its value and calls Invalidate, and all but img skip that when
' the value is unchanged, so any change ends in a repaint. DrawText and DrawPicture read the
' protected layout rectangles mvarTextBounds, mvarImageBounds and mvarDrawBounds as they stand, so
' those must be filled in before either one draws. OnResize forces a full repaint, and OnPaint
' passes each paint event to CalculateHeaderBounds after the base painting.
Imports System.Drawing.Text
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D

Namespace Controls.ControlBase
Public Class CydalioCaptionBar

    ''' <summary>
    ''' DrawPicture draws the image at this rectangle's top-left corner, and the disabled path also
    ''' uses its width and height as the size of the greyed copy.
    ''' </summary>
    Protected mvarImageBounds As Rectangle
    ''' <summary>
    ''' DrawText uses X, Width and Height as the caption's layout box; Y is used only when an image
    ''' is stacked above or below the text.
    ''' </summary>
    Protected mvarTextBounds As Rectangle
    ''' <summary>
    ''' Only Y is read here, as the base from which DrawText centres the caption vertically.
    ''' </summary>
    Protected mvarDrawBounds As Rectangle

    ''' <summary>
    ''' Stored and compared so that a change triggers a repaint; the drawing code here does not read
    ''' the margins.
    ''' </summary>
    Protected mvarImageMargin As Padding
    Protected mvarTextMargin As Padding

    Private mvarImage As Image
    Private mvarImageAlign As ContentAlignment
    Private mvarTextAlign As ContentAlignment
    Private mvarTextImageRelation As TextImageRelation
    Private mvarCaption As String

    Private mvarSuperHeaderType As SuperHeaderTypeEnum
    Protected mvarGradientMode As LinearGradientMode
   
    Protected mvarBackColour1 As Color
    Protected mvarBackColour2 As Color

    ''' <summary>
    ''' Color.Equals compares the colour's name and kind as well as its ARGB value, so Color.Red and
    ''' Color.FromArgb(255, 0, 0) count as different and still cause a repaint.
    ''' </summary>
    Public Property BackColor1() As Color
        Get
            Return mvarBackColour1
        End Get
        Set(ByVal Value As Color)
            If mvarBackColour1.Equals(Value) Then Return

            mvarBackColour1 = Value
            Invalidate()
        End Set
    End Property

    Public Property BackColor2() As Color
        Get
            Return mvarBackColour2
        End Get
        Set(ByVal Value As Color)
            If mvarBackColour2.Equals(Value) Then Return

            mvarBackColour2 = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' VB's = on strings treats Nothing and "" as equal, so switching between them neither stores
    ''' the new value nor repaints.
    ''' </summary>
    Public Property Caption() As String
        Get
            Return mvarCaption
        End Get
        Set(ByVal Value As String)
            If mvarCaption = Value Then Return

            mvarCaption = Value
            Invalidate()
        End Set
    End Property

    Public Property TextImageRelation() As TextImageRelation
        Get
            Return mvarTextImageRelation
        End Get
        Set(ByVal Value As TextImageRelation)
            If mvarTextImageRelation = Value Then Return
  
            mvarTextImageRelation = Value
            Invalidate()
        End Set
    End Property

    Public Property TextAlign() As ContentAlignment
        Get
            Return mvarTextAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            If mvarTextAlign = Value Then Return
  
            mvarTextAlign = Value
            Invalidate()
        End Set
    End Property

    Public Property ImageAlign() As ContentAlignment
        Get
            Return mvarImageAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            If mvarImageAlign = Value Then Return
  
            mvarImageAlign = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' There is no equality check here, so assigning the same image again still repaints. Nothing
    ''' is allowed: it turns off DrawPicture and the stacked-layout offset in DrawText.
    ''' </summary>
    Public Property img() As Image
        Get
            Return mvarImage
        End Get
        Set(ByVal Value As Image)
            mvarImage = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Padding.Equals compares all four sides, so a change to any single side repaints.
    ''' </summary>
    Public Property ImageMargin() As Padding
        Get
            Return mvarImageMargin
        End Get
        Set(ByVal Value As Padding)
            If mvarImageMargin.Equals(Value) Then Return

            mvarImageMargin = Value
            Invalidate()
        End Set
    End Property

    Public Property TextMargin() As Padding
        Get
            Return mvarTextMargin
        End Get
        Set(ByVal Value As Padding)
            If mvarTextMargin.Equals(Value) Then Return

            mvarTextMargin = Value
            Invalidate()
        End Set
    End Property

    Public Property SuperHeaderType() As SuperHeaderTypeEnum
        Get
            Return mvarSuperHeaderType
        End Get
        Set(ByVal Value As SuperHeaderTypeEnum)
            If mvarSuperHeaderType = Value Then Return

            mvarSuperHeaderType = Value
            Invalidate()
        End Set
    End Property

    Public Property GradientMode() As LinearGradientMode
        Get
            Return mvarGradientMode
        End Get
        Set(ByVal Value As LinearGradientMode)
            If mvarGradientMode = Value Then Return

            mvarGradientMode = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Draws Caption in the control's Font and ForeColor inside mvarTextBounds. The StringFormat
    ''' and the vertical start both depend on TextImageRelation and on whether an image is set.
    ''' </summary>
    Protected Sub DrawText(ByVal g As Graphics)

        Dim fnt1 As Font = Font
        Dim mycolour As Color
        mycolour = ForeColor

        Dim shadow As New SolidBrush(mycolour)
        Dim strdTextFormat As New StringFormat

        ' These defaults suit side-by-side layouts: one line, cut with an ellipsis when it
        ' overflows, and left-aligned in the text box.
        strdTextFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
        strdTextFormat.Trimming = StringTrimming.EllipsisCharacter
        strdTextFormat.Alignment = StringAlignment.Near
        Select Case TextImageRelation
            Case TextImageRelation.ImageAboveText
                ' FormatFlags is replaced here instead of combined, which drops NoWrap, so a long
                ' caption can wrap inside the text box when the image sits above it.
                strdTextFormat.FormatFlags = StringFormatFlags.NoClip
                strdTextFormat.Alignment = StringAlignment.Center
                strdTextFormat.Trimming = StringTrimming.None
                strdTextFormat.LineAlignment = StringAlignment.Center
            ' Unlike the case above, NoWrap is kept here, so the caption stays on one line but is
            ' centred horizontally and vertically.
            Case TextImageRelation.TextAboveImage
                strdTextFormat.Alignment = StringAlignment.Center
                strdTextFormat.Trimming = StringTrimming.None
                strdTextFormat.LineAlignment = StringAlignment.Center
        End Select

        ' With Show, an '&' in Caption is hidden and the character after it is underlined as a
        ' mnemonic; use "&&" to draw a literal ampersand.
        strdTextFormat.HotkeyPrefix = HotkeyPrefix.Show

        ' CInt rounds halves to even. With DrawBounds.Y = 0, a text box height of 20 and a font
        ' height of 13, this gives 0 + CInt(10) - CInt(6.5) = 10 - 6 = 4.
        Dim startY As Integer = mvarDrawBounds.Y + CInt(mvarTextBounds.Height / 2) - CInt(Font.Height / 2)
        ' Only stacked layouts with an image start at the text box's top, where
        ' LineAlignment.Center then centres the text in the box. Without an image, the centred
        ' start from above applies to every relation.
        If img IsNot Nothing Then
            Select Case TextImageRelation
                Case TextImageRelation.ImageAboveText
                    startY = mvarTextBounds.Y
                Case TextImageRelation.TextAboveImage
                    startY = mvarTextBounds.Y

            End Select
        End If

        Dim drawRectF As New RectangleF( _
            mvarTextBounds.X, _
            startY, _
            mvarTextBounds.Width, _
            mvarTextBounds.Height)

        ' The Finally block releases the brush and the format even if DrawString throws.
        Try
            g.DrawString(Caption, fnt1, shadow, drawRectF, strdTextFormat)
        Finally
            shadow.Dispose()
            strdTextFormat.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Draws the image only when img is set: a copied Bitmap at full strength while Enabled,
    ''' otherwise a faded greyscale version sized to mvarImageBounds.
    ''' </summary>
    Protected Sub DrawPicture(ByVal g As Graphics)

        If img IsNot Nothing Then
            ' create a new bitmap so that it will work in High contrast black theme
            Using bmpNew1 As New Bitmap(img)
                ' The enabled path draws the copy at the image's own size, so an image larger than
                ' mvarImageBounds is not clipped to it. The disabled path passes the original img
                ' and crops it to the bounds.
                If Enabled Then
                    g.DrawImage(bmpNew1, mvarImageBounds.X, mvarImageBounds.Y)
                Else
                    DrawImageDisabled(g, img, mvarImageBounds, BackColor)
                End If
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Reports whether img is set; derived classes may override it to use another test.
    ''' </summary>
    Friend Overridable Function HasImage() As Boolean
        If img IsNot Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Holds ten colours for one gradient palette: an inside top and bottom pair, a fill top and
    ''' bottom pair, and a border pair. All ten start as Color.Empty.
    ''' </summary>
    Private Class RibbonGradientColors
        Implements IDisposable

        Private mvarInsideTop1 As Color = Color.Empty
        Private mvarInsideTop2 As Color = Color.Empty
        Private mvarInsideBottom1 As Color = Color.Empty
        Private mvarInsideBottom2 As Color = Color.Empty
        Private mvarFillTop1 As Color = Color.Empty
        Private mvarFillTop2 As Color = Color.Empty
        Private mvarFillBottom1 As Color = Color.Empty
        Private mvarFillBottom2 As Color = Color.Empty
        Private mvarBorder1 As Color = Color.Empty
        Private mvarBorder2 As Color = Color.Empty

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The arguments are assigned in declaration order, so callers must pass the inside pairs,
        ''' then the fill pairs, then the border pair.
        ''' </summary>
        Public Sub New(ByVal MyInsideTop1 As Color, ByVal MyInsideTop2 As Color, ByVal MyInsideBottom1 As Color, _
            ByVal MyInsideBottom2 As Color, ByVal MyFillTop1 As Color, ByVal MyFillTop2 As Color, _
            ByVal MyFillBottom1 As Color, ByVal MyFillBottom2 As Color, ByVal MyBorder1 As Color, _
            ByVal MyBorder2 As Color)

            mvarInsideTop1 = MyInsideTop1
            mvarInsideTop2 = MyInsideTop2
            mvarInsideBottom1 = MyInsideBottom1
            mvarInsideBottom2 = MyInsideBottom2
            mvarFillTop1 = MyFillTop1
            mvarFillTop2 = MyFillTop2
            mvarFillBottom1 = MyFillBottom1
            mvarFillBottom2 = MyFillBottom2
            mvarBorder1 = MyBorder1
            mvarBorder2 = MyBorder2

        End Sub

        Public Property InsideTop1() As Color
            Get
                Return mvarInsideTop1
            End Get
            Set(ByVal value As Color)
                mvarInsideTop1 = value
            End Set
        End Property

        Public Property InsideTop2() As Color
            Get
                Return mvarInsideTop2
            End Get
            Set(ByVal value As Color)
                mvarInsideTop2 = value
            End Set
        End Property

        Public Property InsideBottom1() As Color
            Get
                Return mvarInsideBottom1
            End Get
            Set(ByVal value As Color)
                mvarInsideBottom1 = value
            End Set
        End Property

        Public Property InsideBottom2() As Color
            Get
                Return mvarInsideBottom2
            End Get
            Set(ByVal value As Color)
                mvarInsideBottom2 = value
            End Set
        End Property

        Public Property FillTop1() As Color
            Get
                Return mvarFillTop1
            End Get
            Set(ByVal value As Color)
                mvarFillTop1 = value
            End Set
        End Property

        Public Property FillTop2() As Color
            Get
                Return mvarFillTop2
            End Get
            Set(ByVal value As Color)
                mvarFillTop2 = value
            End Set
        End Property

        Public Property FillBottom1() As Color
            Get
                Return mvarFillBottom1
            End Get
            Set(ByVal value As Color)
                mvarFillBottom1 = value
            End Set
        End Property

        Public Property FillBottom2() As Color
            Get
                Return mvarFillBottom2
            End Get
            Set(ByVal value As Color)
                mvarFillBottom2 = value
            End Set
        End Property

        Public Property Border1() As Color
            Get
                Return mvarBorder1
            End Get
            Set(ByVal value As Color)
                mvarBorder1 = value
            End Set
        End Property

        Public Property Border2() As Color
            Get
                Return mvarBorder2
            End Get
            Set(ByVal value As Color)
                mvarBorder2 = value
            End Set
        End Property

        ' To detect redundant calls 
        Private disposedValue As Boolean = False

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' The disposedValue guard makes repeated Dispose calls harmless. Disposing only resets
            ' the colours to Color.Empty, so the palette must not be read after its Using block
            ' ends.
            If Not Me.disposedValue Then
                If disposing Then
                    ' dispose managed state (managed objects).
                    Try
                        mvarInsideTop1 = Color.Empty
                        mvarInsideTop2 = Color.Empty
                        mvarInsideBottom1 = Color.Empty
                        mvarInsideBottom2 = Color.Empty
                        mvarFillTop1 = Color.Empty
                        mvarFillTop2 = Color.Empty
                        mvarFillBottom1 = Color.Empty
                        mvarFillBottom2 = Color.Empty
                        mvarBorder1 = Color.Empty
                        mvarBorder2 = Color.Empty

                    Catch ex As Exception
                    End Try
                End If
            End If
            Me.disposedValue = True
        End Sub
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Paints in three layers. First the whole rectangle gets a Gold-to-Goldenrod gradient. Then a
    ''' ring one pixel in gets the inside colours. Then the area two pixels in gets the fill
    ''' colours. Each layer is split into a top and a bottom half, and each half has its own
    ''' vertical gradient.
    ''' </summary>
    Private Sub DrawActiveContent(g As Graphics, MyRect As Rectangle)
        Using mycolours As New RibbonGradientColors(Color.FromArgb(255, 232, 166), _
            Color.FromArgb(255, 213, 101), Color.FromArgb(255, 232, 98), _
                 Color.FromArgb(236, 204, 241), _
                Color.FromArgb(255, 242, 170), Color.FromArgb(255, 213, 101), _
                Color.FromArgb(218, 165, 32), Color.FromArgb(255, 215, 0), _
            Color.FromArgb(160, 188, 228), Color.FromArgb(121, 153, 194))

            ' correct rectangle to handle everything inside the boundry line
            If MyRect.Width = 0 Then
                ' LinearGradientBrush rejects a rectangle with zero width or height, so a zero
                ' size is raised to 1 before any brush is built.
                MyRect.Width += 1
            End If
            If MyRect.Height = 0 Then
                MyRect.Height += 1
            End If
            ' the border is the same for both 2003 and 2010 versions
            Dim MyLinearGradientBrush1 As New LinearGradientBrush(MyRect, Color.Gold, Color.Goldenrod, LinearGradientMode.Vertical)
            Try
                g.FillRectangle(MyLinearGradientBrush1, MyRect)
            Finally
                If Not MyLinearGradientBrush1 Is Nothing Then MyLinearGradientBrush1.Dispose()
            End Try

            ' draw inside
            MyRect.Inflate(-1, -1)
            Dim MyTopHalfHeight As Integer = CInt(MyRect.Height / 2)
            Dim myTopRect As New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, MyTopHalfHeight)
            Dim myBottomRect As New Rectangle(MyRect.X, MyRect.Y + MyTopHalfHeight, MyRect.Width, MyRect.Height - MyTopHalfHeight)

            Dim TopMyRect As Rectangle = myTopRect
            Dim BottomMyRect As Rectangle = myBottomRect

            'the new code below is needed to handle odd heights of the picturebox
            'when it is resized
            TopMyRect.Inflate(1, 1)
            BottomMyRect.Inflate(1, 1)

            Dim MyInsideTopLinearGradientBrush As New LinearGradientBrush(TopMyRect, mycolours.InsideTop1, mycolours.InsideTop2, LinearGradientMode.Vertical)
            Dim MyInsideBottomLinearGradientBrush As New LinearGradientBrush(BottomMyRect, mycolours.InsideBottom1, mycolours.InsideBottom2, LinearGradientMode.Vertical)

            g.FillRectangle(MyInsideTopLinearGradientBrush, myTopRect)
            g.FillRectangle(MyInsideBottomLinearGradientBrush, myBottomRect)

            MyInsideTopLinearGradientBrush.Dispose()
            MyInsideBottomLinearGradientBrush.Dispose()

            ' draw the fill (the inner shadow)
            MyTopHalfHeight = CInt(MyRect.Height / 2)
            myTopRect = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, MyTopHalfHeight)
            myBottomRect = New Rectangle(MyRect.X, MyRect.Y + MyTopHalfHeight, MyRect.Width, MyRect.Height - MyTopHalfHeight)

            TopMyRect = myTopRect
            BottomMyRect = myBottomRect

            'the new code below is needed to handle odd heights of the picturebox
            'when it is resized
            TopMyRect.Inflate(1, 1)
            BottomMyRect.Inflate(1, 1)

            Dim MyFillTopLinearGradientBrush As New LinearGradientBrush(TopMyRect, mycolours.FillTop1, mycolours.FillTop2, LinearGradientMode.Vertical)
            Dim MyFillBottomLinearGradientBrush As New LinearGradientBrush(BottomMyRect, mycolours.FillBottom1, mycolours.FillBottom2, LinearGradientMode.Vertical)

            ' The second inset shrinks the example to (2,2,96,17). CInt(8.5) rounds to 8, so the
            ' fill halves are (2,2,96,8) and (2,10,96,9), leaving a one-pixel ring of the inside
            ' colours around them.
            MyRect.Inflate(-1, -1)
            MyTopHalfHeight = CInt(MyRect.Height / 2)
            myTopRect = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, MyTopHalfHeight)
            myBottomRect = New Rectangle(MyRect.X, MyRect.Y + MyTopHalfHeight, MyRect.Width, MyRect.Height - MyTopHalfHeight)

            g.FillRectangle(MyFillTopLinearGradientBrush, myTopRect)
            g.FillRectangle(MyFillBottomLinearGradientBrush, myBottomRect)

            MyFillTopLinearGradientBrush.Dispose()
            MyFillBottomLinearGradientBrush.Dispose()

        End Using
    End Sub

    ''' <summary>
    ''' Uses the same three-layer drawing and Gold border as DrawActiveContent; only the paler
    ''' inside and fill palette differs.
    ''' </summary>
    Private Sub DrawCheckedContent(g As Graphics, MyRect As Rectangle)
        Using mycolours As New RibbonGradientColors(Color.FromArgb(255, 255, 251), _
            Color.FromArgb(255, 249, 227), Color.FromArgb(255, 242, 201), _
                Color.FromArgb(255, 248, 181), _
                Color.FromArgb(255, 252, 229), Color.FromArgb(255, 235, 166), _
                Color.FromArgb(255, 230, 164), Color.FromArgb(255, 239, 191), _
            Color.FromArgb(160, 188, 228), Color.FromArgb(121, 153, 194))

            ' correct rectangle to handle everything inside the boundry line
            If MyRect.Width = 0 Then
                MyRect.Width += 1
            End If
            If MyRect.Height = 0 Then
                MyRect.Height += 1
            End If
            ' the border is the same for both 2003 and 2010 versions
            Dim MyLinearGradientBrush1 As New LinearGradientBrush(MyRect, Color.Gold, Color.Goldenrod, LinearGradientMode.Vertical)
            Try
                g.FillRectangle(MyLinearGradientBrush1, MyRect)
            Finally
                If Not MyLinearGradientBrush1 Is Nothing Then MyLinearGradientBrush1.Dispose()
            End Try

            ' draw inside
            MyRect.Inflate(-1, -1)
            Dim MyTopHalfHeight As Integer = CInt(MyRect.Height / 2)
            Dim myTopRect As New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, MyTopHalfHeight)
            Dim myBottomRect As New Rectangle(MyRect.X, MyRect.Y + MyTopHalfHeight, MyRect.Width, MyRect.Height - MyTopHalfHeight)

            Dim TopMyRect As Rectangle = myTopRect
            Dim BottomMyRect As Rectangle = myBottomRect

            'the new code below is needed to handle odd heights of the picturebox
            'when it is resized
            TopMyRect.Inflate(1, 1)
            BottomMyRect.Inflate(1, 1)

            Dim MyInsideTopLinearGradientBrush As New LinearGradientBrush(TopMyRect, mycolours.InsideTop1, mycolours.InsideTop2, LinearGradientMode.Vertical)
            Dim MyInsideBottomLinearGradientBrush As New LinearGradientBrush(BottomMyRect, mycolours.InsideBottom1, mycolours.InsideBottom2, LinearGradientMode.Vertical)

            g.FillRectangle(MyInsideTopLinearGradientBrush, myTopRect)
            g.FillRectangle(MyInsideBottomLinearGradientBrush, myBottomRect)

            MyInsideTopLinearGradientBrush.Dispose()
            MyInsideBottomLinearGradientBrush.Dispose()

            ' draw the fill (the inner shadow)
            MyTopHalfHeight = CInt(MyRect.Height / 2)
            myTopRect = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, MyTopHalfHeight)
            myBottomRect = New Rectangle(MyRect.X, MyRect.Y + MyTopHalfHeight, MyRect.Width, MyRect.Height - MyTopHalfHeight)

            TopMyRect = myTopRect
            BottomMyRect = myBottomRect

            'the new code below is needed to handle odd heights of the picturebox
            'when it is resized
            TopMyRect.Inflate(1, 1)
            BottomMyRect.Inflate(1, 1)

            Dim MyFillTopLinearGradientBrush As New LinearGradientBrush(TopMyRect, mycolours.FillTop1, mycolours.FillTop2, LinearGradientMode.Vertical)
            Dim MyFillBottomLinearGradientBrush As New LinearGradientBrush(BottomMyRect, mycolours.FillBottom1, mycolours.FillBottom2, LinearGradientMode.Vertical)

            MyRect.Inflate(-1, -1)
            MyTopHalfHeight = CInt(MyRect.Height / 2)
            myTopRect = New Rectangle(MyRect.X, MyRect.Y, MyRect.Width, MyTopHalfHeight)
            myBottomRect = New Rectangle(MyRect.X, MyRect.Y + MyTopHalfHeight, MyRect.Width, MyRect.Height - MyTopHalfHeight)

            g.FillRectangle(MyFillTopLinearGradientBrush, myTopRect)
            g.FillRectangle(MyFillBottomLinearGradientBrush, myBottomRect)

            MyFillTopLinearGradientBrush.Dispose()
            MyFillBottomLinearGradientBrush.Dispose()

        End Using
    End Sub

    ''' <summary>
    ''' Draws a greyed, faded copy of the image by first rendering it disabled onto a temporary
    ''' bitmap the size of bounds, then drawing that bitmap with reduced alpha. The bounds need a
    ''' positive width and height, because a Bitmap cannot be created with a zero size.
    ''' </summary>
    Private Sub DrawImageDisabled(ByVal g As Graphics, ByVal image As Image, ByVal bounds As Rectangle, ByVal backColor As Color)
        Using bitmap As New Bitmap(bounds.Width, bounds.Height), attributes As New ImageAttributes()
            Using bitmapGraphics As Graphics = Graphics.FromImage(bitmap)
                Dim matrix As New ColorMatrix()
                ' A new ColorMatrix is the identity, and Matrix33 scales alpha, so a fully opaque
                ' pixel with alpha 255 is drawn at about 178.
                matrix.Matrix33 = 0.7F
                attributes.SetColorMatrix(matrix)
                ' The image is drawn at (0,0) on a bitmap only as large as bounds, so any part
                ' beyond the bounds' width or height is cropped.
                ControlPaint.DrawImageDisabled(bitmapGraphics, image, 0, 0, backColor)
            End Using
            ' The source rectangle matches the bitmap's full size, so the copy is drawn one to one
            ' into bounds, with only the alpha scaling applied.
            g.DrawImage(bitmap, bounds, 0, 0, bounds.Width, bounds.Height, GraphicsUnit.Pixel, attributes)
        End Using
    End Sub

    ''' <summary>
    ''' The drawn layers depend on the control's size, so a resize invalidates the whole surface
    ''' instead of only the newly exposed area.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Invalidate()
    End Sub

    ''' <summary>
    ''' The base paint runs first, so whatever CalculateHeaderBounds does with the same event
    ''' happens after the base painting.
    ''' </summary>
    Protected Overrides Sub OnPaint(pevent As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(pevent)

        Dim MyRect As Rectangle = pevent.ClipRectangle
        CalculateHeaderBounds(pevent)
    End Sub
End Class
End Namespace
