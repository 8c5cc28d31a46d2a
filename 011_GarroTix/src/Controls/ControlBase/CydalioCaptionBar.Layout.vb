' CydalioCaptionBar lays out and paints its header in one call made with the paint event's
' arguments. It first fills the background, then computes the image and text rectangles from the
' margins, the image size and TextImageRelation. It stores them in fields before DrawPicture and
' DrawText run, so those rectangles are recomputed on every paint.
Imports System.Drawing.Drawing2D
Namespace Controls.ControlBase
Partial Class CydalioCaptionBar

    ''' <summary>
    ''' Lays the caption bar out and paints it: the background (plain gradient for SHT_None, the
    ''' active shading for the *_Active header types, the checked shading for the others), then
    ''' the image and the caption placed by TextImageRelation and the margins.
    ''' </summary>
    Protected Overridable Sub CalculateHeaderBounds(ByVal pevent As PaintEventArgs)
        Dim g As Graphics = pevent.Graphics
        mvarDrawBounds = ClientRectangle
        ' An empty client area stops everything before painting, since a gradient brush cannot be
        ' built on a zero-width or zero-height rectangle.
        If mvarDrawBounds.Width <= 0 OrElse mvarDrawBounds.Height <= 0 Then Exit Sub

        If mvarSuperHeaderType = SuperHeaderTypeEnum.SHT_None Then
            ' With the gradient mode None, both colours are the first back colour. The same brush
            ' then paints a solid fill, and the direction has no effect.
            Dim mode As System.Drawing.Drawing2D.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
            Dim secondColour As Color = mvarBackColour1
            If mvarGradientMode <> LinearGradientMode.None Then
                mode = CType(mvarGradientMode, System.Drawing.Drawing2D.LinearGradientMode)
                secondColour = mvarBackColour2
            End If
            Using backBrush As New LinearGradientBrush(mvarDrawBounds, mvarBackColour1, secondColour, mode)
                g.FillRectangle(backBrush, mvarDrawBounds)
            End Using
        ElseIf mvarSuperHeaderType.ToString().EndsWith("_Active") Then
            DrawActiveContent(g, mvarDrawBounds)
        Else
            DrawCheckedContent(g, mvarDrawBounds)
        End If

        ' The inner area is the draw area less the image margin, clamped at zero. For example,
        ' 100×30 with a margin of 4 on each side gives (4, 4, 92, 22).
        Dim inner As New Rectangle(mvarDrawBounds.X + mvarImageMargin.Left, mvarDrawBounds.Y + mvarImageMargin.Top, _
            System.Math.Max(0, mvarDrawBounds.Width - mvarImageMargin.Horizontal), System.Math.Max(0, mvarDrawBounds.Height - mvarImageMargin.Vertical))
        Dim imageSize As Size = Size.Empty
        ' With no image, the size stays empty, so the image rectangle has zero size but still
        ' fixes where the text starts.
        If HasImage() Then imageSize = img.Size
        Select Case mvarTextImageRelation
            Case TextImageRelation.ImageAboveText
                ' The image is centred across the top of the inner area, and the text fills what
                ' lies under it. For example, a 16-pixel image in an inner width of 92 starts at x
                ' = 4 + (92 − 16) \ 2 = 42.
                mvarImageBounds = New Rectangle(inner.X + (inner.Width - imageSize.Width) \ 2, inner.Y, imageSize.Width, imageSize.Height)
                mvarTextBounds = New Rectangle(mvarDrawBounds.X + mvarTextMargin.Left, mvarImageBounds.Bottom + mvarTextMargin.Top, _
                    System.Math.Max(0, mvarDrawBounds.Width - mvarTextMargin.Horizontal), System.Math.Max(0, mvarDrawBounds.Bottom - mvarImageBounds.Bottom - mvarTextMargin.Vertical))
            Case TextImageRelation.TextAboveImage
                ' The image sits at the bottom of the inner area, and the text height ends at the
                ' image's top less the text margins.
                mvarImageBounds = New Rectangle(inner.X + (inner.Width - imageSize.Width) \ 2, inner.Bottom - imageSize.Height, imageSize.Width, imageSize.Height)
                mvarTextBounds = New Rectangle(mvarDrawBounds.X + mvarTextMargin.Left, mvarDrawBounds.Y + mvarTextMargin.Top, _
                    System.Math.Max(0, mvarDrawBounds.Width - mvarTextMargin.Horizontal), System.Math.Max(0, mvarImageBounds.Y - mvarDrawBounds.Y - mvarTextMargin.Vertical))
            Case TextImageRelation.TextBeforeImage
                ' The image is right-aligned and centred vertically, and the text width stops at
                ' the image's left edge.
                mvarImageBounds = New Rectangle(inner.Right - imageSize.Width, inner.Y + (inner.Height - imageSize.Height) \ 2, imageSize.Width, imageSize.Height)
                mvarTextBounds = New Rectangle(mvarDrawBounds.X + mvarTextMargin.Left, mvarDrawBounds.Y + mvarTextMargin.Top, _
                    System.Math.Max(0, mvarImageBounds.X - mvarDrawBounds.X - mvarTextMargin.Horizontal), System.Math.Max(0, mvarDrawBounds.Height - mvarTextMargin.Vertical))
            Case Else
                ' Every other relation, including ImageBeforeText and Overlay, puts the image at
                ' the left. With no image, the text starts at the image margin plus the text
                ' margin.
                mvarImageBounds = New Rectangle(inner.X, inner.Y + (inner.Height - imageSize.Height) \ 2, imageSize.Width, imageSize.Height)
                mvarTextBounds = New Rectangle(mvarImageBounds.Right + mvarTextMargin.Left, mvarDrawBounds.Y + mvarTextMargin.Top, _
                    System.Math.Max(0, mvarDrawBounds.Right - mvarImageBounds.Right - mvarTextMargin.Horizontal), System.Math.Max(0, mvarDrawBounds.Height - mvarTextMargin.Vertical))
        End Select

        ' Drawn after the background, so the image and caption lie on top of it. An empty caption
        ' is not drawn.
        If HasImage() Then DrawPicture(g)
        If Not String.IsNullOrEmpty(Caption) Then DrawText(g)
    End Sub

End Class
End Namespace
