' Draws a clickable item with an arrow glyph, a title and subtitle, an optional item image and two
' detail lines, all at fixed pixel positions. When the pointer hovers over the item or presses it,
' a translucent steel-blue overlay is added. The four mouse overrides only flip two flags and call
' Refresh, and OnPaint reads those flags to choose the overlay. The text and image setters only
' store values, so a change shows at the next repaint.
Namespace GarroTix.Utility.Configuration.Controls
Public Class CopyReplaceItem
    Inherits Control

    ''' <summary>
    ''' Loaded from resources when the control is constructed and drawn at the top-left corner, at
    ''' (8, 8), beside the title.
    ''' </summary>
    Private mvarArrowImage As Image = My.Resources.CopyReplaceArrow
    Private mvarItemImage As Image = Nothing
    Private mvarTitle As String = "Title"
    Private mvarSubTitle As String = "Subtitle"
    Private mvarLine1 As String = "Line1"
    Private mvarLine2 As String = "Line2"

    ''' <summary>
    ''' The hover flag is set by OnMouseEnter and OnMouseLeave, and the press flag by OnMouseDown
    ''' and OnMouseUp. Only OnPaint reads them.
    ''' </summary>
    Private mvarHowered As Boolean = False
    Private mvarMouseDown As Boolean = False

    Sub New()

    End Sub

    Public Property ItemImage As Image
        Get
            Return mvarItemImage
        End Get
        Set(value As Image)
            mvarItemImage = value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return mvarTitle
        End Get
        Set(value As String)
            mvarTitle = value
        End Set
    End Property

    Public Property SubTitle() As String
        Get
            Return mvarSubTitle
        End Get
        Set(value As String)
            mvarSubTitle = value
        End Set
    End Property

    Public Property Line1() As String
        Get
            Return mvarLine1
        End Get
        Set(value As String)
            mvarLine1 = value
        End Set
    End Property

    Public Property Line2() As String
        Get
            Return mvarLine2
        End Get
        Set(value As String)
            mvarLine2 = value
        End Set
    End Property

    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        e.Graphics.DrawImage(mvarArrowImage, New Point(8, 8))
        ' The fonts take the control's font family but use fixed sizes of 12, 8 and 9 bold, so the
        ' size of the Font property has no effect. Using disposes them after each paint.
        Using titleFont As New Font(Me.Font.FontFamily, 12), smallFont As New Font(Me.Font.FontFamily, 8), boldFont As New Font(Me.Font.FontFamily, 9, FontStyle.Bold)
            e.Graphics.DrawString(mvarTitle, titleFont, Brushes.Navy, New Point(24, 8))
            e.Graphics.DrawString(mvarSubTitle, smallFont, Brushes.Navy, New Point(24, 30))
            ' When no item image is set, nothing is drawn here, and both lines keep their x offset
            ' of 60.
            If Not (mvarItemImage Is Nothing) Then e.Graphics.DrawImage(mvarItemImage, New Point(36, 60))
            e.Graphics.DrawString(mvarLine1, boldFont, Brushes.Black, New Point(60, 52))
            e.Graphics.DrawString(mvarLine2, smallFont, Brushes.Navy, New Point(60, 70))
        End Using

        ' The press check comes first, so pressing while hovering shows the darker alpha 47 shade
        ' instead of alpha 15.
        If (mvarMouseDown) Then
            ' Subtracting 1 keeps the border pen inside the client area. For a 200x90 control, the
            ' border runs from (0, 0) to (199, 89).
            Dim layoutRect As Rectangle = New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
            Using shadeBrush As New SolidBrush(Color.FromArgb(47, Color.SteelBlue))
                e.Graphics.FillRectangle(shadeBrush, layoutRect)
            End Using
            e.Graphics.DrawRectangle(Pens.LightSteelBlue, layoutRect)
        ElseIf (mvarHowered) Then
            Dim layoutRect As Rectangle = New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
            Using shadeBrush As New SolidBrush(Color.FromArgb(15, Color.SteelBlue))
                e.Graphics.FillRectangle(shadeBrush, layoutRect)
            End Using
            e.Graphics.DrawRectangle(Pens.LightSteelBlue, layoutRect)
        End If
    End Sub

    Protected Overrides Sub OnMouseEnter(e As System.EventArgs)
        MyBase.OnMouseEnter(e)

        mvarHowered = True
        ' Refresh repaints at once, so the shade appears without waiting for a queued paint.
        Me.Refresh()
    End Sub

    Protected Overrides Sub OnMouseLeave(e As System.EventArgs)
        MyBase.OnMouseLeave(e)

        ' This clears only the hover flag, so a press that continues after the pointer leaves
        ' still draws the darker shade.
        mvarHowered = False
        Me.Refresh()
    End Sub

    Protected Overrides Sub OnMouseDown(e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)

        mvarMouseDown = True
        Me.Refresh()
    End Sub

    Protected Overrides Sub OnMouseUp(e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseUp(e)

        ' If the pointer is still over the control, clearing the press flag lets the lighter hover
        ' shade return.
        mvarMouseDown = False
        Me.Refresh()
    End Sub

End Class
End Namespace
