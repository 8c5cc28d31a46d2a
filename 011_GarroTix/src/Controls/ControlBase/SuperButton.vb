' Draws a button face on top of the surface the base control paints, adding an optional image and
' a single line of text. The image comes from the Image property or, failing that, from ImageList
' at ImageIndex. Text and image are placed within the bounds fields, and text changes recalculate
' those bounds before repainting. Mouse handlers track whether a button is held and redraw only
' the text straight onto the screen in the hover colour, then in the normal colour when the
' pointer leaves.
Imports System.ComponentModel

Namespace Controls.ControlBase
<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.Button))> _
Public Class SuperButton
    Inherits SuperControl

    Protected mvarImagePositionLeft As Boolean
    ''' <summary>
    ''' Separate from Control.Enabled: it only switches the text to the inactive colour and stops
    ''' hover redraws, and it starts True in the constructor.
    ''' </summary>
    Protected mvarButtonEnabled As Boolean
    ''' <summary>
    ''' True from OnMouseDown until OnMouseUp; while set, OnMouseMove leaves the text colour
    ''' unchanged.
    ''' </summary>
    Protected mvarMouseDown As Boolean
    Protected mvarMouseTextColor As Color


    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        mvarButtonEnabled = True

        ' Default hover colour until MouseTextColor is assigned.
        mvarMouseTextColor = SystemColors.HotTrack

    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        MyBase.OnTextChanged(e)
        ' New text can change the text and image bounds, so they are recomputed before the repaint
        ' uses them.
        Recalculate()
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        'When the control is repainted, repaint the parent header
        'then draw the text over the top
        ' The base draws the surface and then raises Paint, so the image and text land on top of
        ' both.
        MyBase.OnPaint(e)

        ' Image first and text second, so text overlapping the image area is drawn on top of it.
        If HasImage() Then
            DrawButtonImage(e.Graphics)
        End If
        If Text.Length > 0 Then
            DrawButtonText(e.Graphics)
        End If
    End Sub

    Protected Overridable Sub DrawButtonImage(ByVal g As Graphics)
        Dim bm As Bitmap
        Dim ownsBitmap As Boolean = False

        ' A directly assigned Image takes precedence over the ImageList entry and is not disposed
        ' here, because this method did not create it.
        If mvarImage IsNot Nothing Then
            bm = CType(mvarImage, Bitmap)
        Else
            ' An ImageIndex of -1 means no list image, so nothing is drawn.
            If ImageIndex = -1 Then
                Exit Sub
            End If
            ' The list image is copied into a new Bitmap that this method owns, and ownsBitmap
            ' makes sure that copy is disposed after drawing.
            Using listImage As Image = mvarImageList.Images(ImageIndex)
                bm = New Bitmap(listImage)
            End Using
            ownsBitmap = True
        End If

        If Not bm Is Nothing Then
            ' Centres the image vertically in the image bounds; with DrawBounds.Y 2, image bounds
            ' height 24 and a 16-pixel bitmap, y = 2 + 12 - 8 = 6 (CInt rounds halves to even, so
            ' 3.5 becomes 4).
            Dim yPoint As Integer = mvarDrawBounds.Y + CInt(mvarImageBounds.Height / 2) - CInt(bm.Height / 2)
            Try
                g.DrawImage(bm, mvarImageBounds.X, yPoint)
            Finally
                If ownsBitmap Then
                    bm.Dispose()
                End If
            End Try
        End If
    End Sub

    Protected Overridable Sub DrawButtonText(ByVal g As Graphics, Optional ByVal IsMouseOver As Boolean = False)
        'Helper method that draws the superheader text over the top of the header
        'The header does not know the text settings, therefore the text display method cannot reside with the base class
        Dim c As Color
        Dim MyFont As Font = MyBase.Font
        ' When ButtonEnabled is False the inactive colour always wins, even while hovering;
        ' otherwise the hover flag picks MouseTextColor over the normal text colour.
        If ButtonEnabled Then
            If IsMouseOver Then
                c = mvarMouseTextColor
            Else
                c = mvarTextColor
            End If

        Else
            c = mvarTextInactiveColor
        End If
        Dim myBrush As New SolidBrush(c)
        Dim myStringFormat As New StringFormat
        myStringFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
        myStringFormat.Trimming = StringTrimming.EllipsisCharacter

        ' Only the horizontal part of ContentAlignment is used; vertical placement is handled by
        ' the yPoint calculation below, with LineAlignment kept at Near.
        Select Case mvarTextAlign
            Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                'Set horizontal alignment
                myStringFormat.Alignment = StringAlignment.Center
            Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                'Set horizontal alignment
                myStringFormat.Alignment = StringAlignment.Near
            Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                'Set horizontal alignment
                myStringFormat.Alignment = StringAlignment.Far
        End Select

        ' Draw the text
        myStringFormat.LineAlignment = StringAlignment.Near
        ' An ampersand in Text is drawn as an underline under the next character rather than shown
        ' literally.
        myStringFormat.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Show

        ' Centres the text line in the text bounds; with DrawBounds.Y 0, bounds height 20 and text
        ' height 13, y = 0 + 10 - CInt(6.5) = 10 - 6 = 4.
        Dim yPoint As Integer = mvarDrawBounds.Y + CInt(mvarTextBounds.Height / 2) - CInt(mvarTextHeight / 2)

        'Create the bounding rectangle of the text
        Dim FileBounds As New RectangleF(mvarTextBounds.X, yPoint, mvarTextBounds.Width, mvarTextBounds.Height)

        Try
            g.DrawString(Text, MyFont, myBrush, FileBounds, myStringFormat)
        Finally
            myBrush.Dispose()
            myStringFormat.Dispose()
        End Try
    End Sub

    <Category("SuperButton")> _
    <Description("The button is enabled or disabled.")> _
    Public Property ButtonEnabled() As Boolean
        Get
            Return mvarButtonEnabled
        End Get
        Set(ByVal value As Boolean)
            ' Repaints only on a real change so the text is redrawn in the matching colour.
            If mvarButtonEnabled <> value Then
                mvarButtonEnabled = value
                Invalidate()
            End If
        End Set
    End Property


    <Category("SuperButton")> _
    <Description("position of the image on the button")> _
    Public Property ImagePositionLeft() As Boolean
        Get
            Return mvarImagePositionLeft
        End Get
        Set(ByVal value As Boolean)
            If mvarImagePositionLeft <> value Then
                mvarImagePositionLeft = value
                ' The image side changes the layout, so the bounds are recomputed before
                ' repainting.
                Recalculate()
                Invalidate()
            End If
        End Set
    End Property

    Public Property MouseTextColor() As Color
        Get
            Return mvarMouseTextColor
        End Get

        Set(ByVal Value As Color)
            ' No Invalidate here; the new colour appears on the next hover redraw.
            If mvarMouseTextColor.Equals(Value) = False Then
                mvarMouseTextColor = Value
            End If
        End Set
    End Property


    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        mvarMouseDown = True
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        mvarMouseDown = False
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)

        ' While a button is held the hover redraw is skipped.
        If mvarMouseDown Then
        Else
            If ButtonEnabled = False Then
                Exit Sub
            End If
            ' Draws straight onto the control outside the paint cycle; the next full paint
            ' replaces this text with the normal colour.
            Using g As Graphics = CreateGraphics()
                DrawButtonText(g, True)
            End Using
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        ' Redraws the text with IsMouseOver False, which restores the normal or inactive colour
        ' after a hover.
        Using g As Graphics = CreateGraphics()
            DrawButtonText(g)
        End Using
    End Sub

End Class
End Namespace
