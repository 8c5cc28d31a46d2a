Namespace Controls.ControlBase
''' <summary>
''' The panel base of SuperPanelView: the gradient panel of SuperPanelTop under the name its
''' views inherit. DrawBounds follows the client area, and painting goes through DoPaint.
''' </summary>
Public Class SuperPanel
    Inherits SuperPanelTop

    Public Sub New()
        MyBase.New()
        mvarDrawBounds = ClientRectangle
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        mvarDrawBounds = ClientRectangle
        MyBase.OnSizeChanged(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        DoPaint(e)
    End Sub

End Class
End Namespace
