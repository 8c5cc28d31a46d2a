Imports System.Drawing.Drawing2D
Namespace Controls.ControlBase
Partial Public Class SuperHeader

    ''' <summary>
    ''' Splits the draw bounds into the image, text and busy-marker areas. The indent is kept free
    ''' on the image side, the image takes its own width plus two pixels, and the text takes the
    ''' rest. While ShowBusy is set, a square as high as the header is kept free on the right for
    ''' the busy marker.
    ''' </summary>
    Protected Overridable Sub CalculateHeaderBounds()
        Dim bounds As Rectangle = mvarDrawBounds
        Dim imageWidth As Integer = 0
        If HasImage() Then
            If mvarImage IsNot Nothing Then
                imageWidth = mvarImage.Width
            ElseIf mvarImageList IsNot Nothing Then
                imageWidth = mvarImageList.ImageSize.Width
            End If
        End If
        Dim busyWidth As Integer = 0
        If mvarShowBusy Then busyWidth = bounds.Height
        mvarBusyBounds = New Rectangle(bounds.Right - busyWidth, bounds.Y, busyWidth, bounds.Height)
        Dim left As Integer = bounds.X + mvarIndent + 2
        Dim right As Integer = bounds.Right - busyWidth - 2
        If imageWidth > 0 Then
            If mvarImagePositionLeft Then
                mvarImageBounds = New Rectangle(left, bounds.Y, imageWidth, bounds.Height)
                left += imageWidth + 2
            Else
                mvarImageBounds = New Rectangle(right - imageWidth, bounds.Y, imageWidth, bounds.Height)
                right -= imageWidth + 2
            End If
        Else
            mvarImageBounds = New Rectangle(bounds.X, bounds.Y, 0, bounds.Height)
        End If
        mvarTextBounds = New Rectangle(left, bounds.Y, System.Math.Max(0, right - left), bounds.Height)
    End Sub

    ''' <summary>
    ''' Draws the busy marker: a ring of eight dots in the busy bounds, in the header's fore colour.
    ''' </summary>
    Protected Overridable Sub DrawBusy(ByVal g As Graphics)
        CalculateHeaderBounds()
        If mvarBusyBounds.Width <= 4 Then Exit Sub
        Dim size As Integer = System.Math.Max(2, mvarBusyBounds.Height \ 6)
        Dim radius As Double = mvarBusyBounds.Height / 2 - size - 1
        Dim cx As Double = mvarBusyBounds.X + mvarBusyBounds.Width / 2
        Dim cy As Double = mvarBusyBounds.Y + mvarBusyBounds.Height / 2
        Dim oldMode As SmoothingMode = g.SmoothingMode
        g.SmoothingMode = SmoothingMode.AntiAlias
        For index As Integer = 0 To 7
            Dim angle As Double = index * System.Math.PI / 4
            Using b As New SolidBrush(Color.FromArgb(80 + index * 20, mvarForeColor))
                g.FillEllipse(b, CSng(cx + radius * System.Math.Cos(angle) - size / 2), CSng(cy + radius * System.Math.Sin(angle) - size / 2), size, size)
            End Using
        Next
        g.SmoothingMode = oldMode
    End Sub

End Class
End Namespace
