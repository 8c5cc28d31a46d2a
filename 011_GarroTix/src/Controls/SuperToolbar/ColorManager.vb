Namespace Controls.SuperToolbar
    ''' <summary>
    ''' Paints the states of a tool band button: the highlight of a hot, pushed or checked button
    ''' and a greyed image for a disabled one.
    ''' </summary>
    Public Class ColorManager
        Implements IDisposable

        Public Enum HighlightMode
            Hot
            Pushed
            Checked
        End Enum

        Private ReadOnly mvarHotBrush As New SolidBrush(Color.FromArgb(182, 189, 210))
        Private ReadOnly mvarPushedBrush As New SolidBrush(Color.FromArgb(133, 146, 181))
        Private ReadOnly mvarCheckedBrush As New SolidBrush(Color.FromArgb(212, 213, 216))
        Private ReadOnly mvarBorderPen As New Pen(SystemColors.Highlight)

        ''' <summary>
        ''' Fills the button rectangle in the colour of the state and outlines it. MyDropDown
        ''' leaves the right-hand drop-down part of the button unfilled.
        ''' </summary>
        Public Sub DrawButtonHighlight(ByVal g As Graphics, ByVal MyBounds As Rectangle, ByVal MyDropDown As Boolean, ByVal MyMode As HighlightMode)
            If MyBounds.Width <= 0 OrElse MyBounds.Height <= 0 Then Exit Sub
            Dim fillBrush As Brush = mvarHotBrush
            If MyMode = HighlightMode.Pushed Then fillBrush = mvarPushedBrush
            If MyMode = HighlightMode.Checked Then fillBrush = mvarCheckedBrush
            Dim fillBounds As Rectangle = MyBounds
            If MyDropDown Then fillBounds.Width = System.Math.Max(0, fillBounds.Width - 12)
            g.FillRectangle(fillBrush, fillBounds)
            g.DrawRectangle(mvarBorderPen, MyBounds.X, MyBounds.Y, MyBounds.Width - 1, MyBounds.Height - 1)
        End Sub

        Public Sub DrawImageDisabled(ByVal g As Graphics, ByVal MyImage As Image, ByVal MyBounds As Rectangle, ByVal MyBackColor As Color)
            If MyImage Is Nothing Then Exit Sub
            ControlPaint.DrawImageDisabled(g, MyImage, MyBounds.X, MyBounds.Y, MyBackColor)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mvarHotBrush.Dispose()
            mvarPushedBrush.Dispose()
            mvarCheckedBrush.Dispose()
            mvarBorderPen.Dispose()
        End Sub
    End Class
End Namespace
