' Contract pairing a flag for drawing a border with its color.
Namespace Controls.ControlBase
    Public Interface IDrawBorder
        Property DrawBorder() As Boolean
        Property DrawBorderColor() As Color
    End Interface
End Namespace
